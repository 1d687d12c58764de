' Implements a toolbar that hosts the control of one selected task pane tool inside a scrollable
' pager. Above the pager sits a header toolbar with a navigation menu or a caption label and a
' close button. Home, back and forward navigation tools sit either in that header or in a separate
' navigation area. Selection always passes through SetSelectedTaskPaneTool, which validates the
' tool, raises the before and after selection events, records the key in a HistoryList and
' reparents the tool's control into the pager. Docked and floating sizes are derived from content
' extents plus header, navigation area and splitter sizes, and header measurements are cached
' between OnResizeBegin and OnResizeEnd. Home and selected tools are persisted by key and resolved
' once a toolbars manager and tools exist, while the MDI merge hooks swap the history for a
' snapshot and restore it on disconnect.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.Pager
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region

Namespace Infragistics.Win.UltraWinToolbars
    ''' <summary>
    ''' Represents a toolbar that displays a 'Task Pane' control.
    ''' </summary>
    <TypeConverter(GetType(UltraTaskPaneToolbar.TaskPaneToolbarConverter))> _
    <Serializable()> _
    Public Class UltraTaskPaneToolbar
        Inherits UltraToolbar
        Implements IToolsCollectionOwner, IDeserializationCallback

#Region "Constants"

        ''' <summary>
        ''' Pixels added to docked extents for the resize splitter, and only while AllowResize is
        ''' True. For example, a left-docked pane with a content extent of 125 occupies 128 when
        ''' resizable and 125 when not.
        ''' </summary>
        Friend Const SplitterExtent As Integer = 3

        ''' <summary>
        ''' Default content extent. ShouldSerializeDockedContentExtent compares against it, so only
        ''' other values are persisted and a missing entry on load falls back to this value.
        ''' </summary>
        Private Const DockedContentExtentDefault As Int32 = 125
        ''' <summary>
        ''' Shared default for the docked minimum and maximum. MaximumDockedExtent reads a maximum
        ''' of 0 as no upper limit, and a minimum of 0 adds nothing in MinimumDockedExtent.
        ''' </summary>
        Private Const DockedContentExtentMinMaxDefault As Int32 = 0

        Private Const AllowResizeDefault As Boolean = True

        ''' <summary>
        ''' An empty size means no floating content size or bound is set.
        ''' CalculateFloatingWindowSize then falls back to a built-in size, and the min/max checks
        ''' skip every zero component.
        ''' </summary>
        Private Shared ReadOnly FloatingContentSizeDefault As Size = Size.Empty

        ''' <summary>
        ''' Caps the navigation menu's width while docked at the top or bottom. It also serves as
        ''' the default floating content width in CalculateFloatingWindowSize.
        ''' </summary>
        Private Const MaxHorizontalDockedMenuWidth As Integer = 200

        ''' <summary>
        ''' Sentinel for the resize-time caches. Because it is 0, a cached measurement that is
        ''' genuinely 0 reads as unset and is simply recomputed on each access.
        ''' </summary>
        Private Const CachedValueIsNotSet As Integer = 0

        ' Need to account for the extra row of pixels along the top edge of the docked control.
        Friend Const PreContentAreaPaddingY As Integer = 1

        ' Task Pane Navigation Area Layout Constants
        Friend Const PreNavigationButtonPadding As Integer = 3
        Friend Const PostNavigationButtonPadding As Integer = 5

        ''' <summary>
        ''' NavigationAreaWidth adds the separator spacing and width only before a navigation tool
        ''' whose IsFirstInGroupResolved is True, giving 3 + 2 + 3 = 8 extra pixels per separator.
        ''' </summary>
        Friend Const PreNavigationSeparatorSpacing As Integer = 3
        Friend Const PostNavigationSeparatorSpacing As Integer = 3
        Friend Const NavigationSeparatorWidth As Integer = 2

        ''' <summary>
        ''' Added before each navigation tool's measured width in NavigationAreaWidth.
        ''' </summary>
        Friend Const PreNavigationToolSpacing As Integer = 2

#End Region

#Region "Private Variables"

        ''' <summary>
        ''' Content extent that excludes the header and the splitter. ActualDockedExtent adds those
        ''' to get the height reported while docked.
        ''' </summary>
        Private _dockedContentExtent As Int32 = DockedContentExtentDefault
        Private _dockedContentExtentMin As Int32 = DockedContentExtentMinMaxDefault
        Private _dockedContentExtentMax As Int32 = DockedContentExtentMinMaxDefault

        ''' <summary>
        ''' Floating content size without the header area. The InternalSetFloatingSize override
        ''' keeps it in step when the floating window itself is resized.
        ''' </summary>
        Private _floatingContentSize As Size = UltraTaskPaneToolbar.FloatingContentSizeDefault
        Private _floatingContentSizeMin As Size = UltraTaskPaneToolbar.FloatingContentSizeDefault
        Private _floatingContentSizeMax As Size = UltraTaskPaneToolbar.FloatingContentSizeDefault

        Private _navigationButtonStyle As NavigationButtonStyle = UltraWinToolbars.NavigationButtonStyle.Default

        Private _allowNavigationViaMenu As DefaultableBoolean = DefaultableBoolean.Default

        Private _allowResize As Boolean = UltraTaskPaneToolbar.AllowResizeDefault

        Private _showHomeButton As DefaultableBoolean = DefaultableBoolean.Default

        ''' <summary>
        ''' The property getters create these holders lazily through CreateAppearanceHolder, which
        ''' also hooks their change events. Holders restored by the deserialization constructor are
        ''' hooked later in OnDeserializationBase.
        ''' </summary>
        Private activeCaptionAppearanceHolder As AppearanceHolder = Nothing
        Private _appearanceHolder As AppearanceHolder = Nothing
        Private hotTrackScrollButtonAppearanceHolder As AppearanceHolder = Nothing
        Private navigationButtonAreaAppearanceHolder As AppearanceHolder = Nothing
        Private scrollButtonAppearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Resolved tool references. While they are Nothing, the matching key fields below may hold
        ''' a pending key from serialization, cloning or the key properties.
        ''' </summary>
        Private _homeTaskPaneTool As ToolBase = Nothing
        Private _selectedTaskPaneTool As ToolBase = Nothing

        ''' <summary>
        ''' Header and navigation parts are built on first access by their Friend properties, which
        ''' set spring, group and width settings on creation.
        ''' </summary>
        Private _navigationMenuTool As TaskPaneToolbarMenuTool = Nothing
        Private _navigationLabelTool As TaskPaneToolbarLabelTool = Nothing
        Private _headerToolbar As UltraToolbar = Nothing
        Private _closeButtonTool As ToolbarCloseButtonTool = Nothing

        Private _navigateHomeTool As TaskPaneNavigationTool = Nothing
        Private _navigatePreviousTool As TaskPaneNavigationTool = Nothing
        Private _navigateNextTool As TaskPaneNavigationTool = Nothing

        ''' <summary>
        ''' Created on the first PagerInfo access together with its event handlers. OnDispose
        ''' unhooks those handlers and disposes it.
        ''' </summary>
        Private _pagerInfo As Infragistics.Win.Pager.PagerInfo = Nothing

        ''' <summary>
        ''' Navigation history of tool keys. It is created on demand by the History property and
        ''' swapped for a snapshot while MDI merges are in place.
        ''' </summary>
        Private _history As HistoryList = Nothing

        ''' <summary>
        ''' Keys waiting for resolution by InitializeSerializedToolsFromKey. The home and selection
        ''' setters reset them to Nothing once a tool is actually assigned.
        ''' </summary>
        Private _selectedTaskPaneToolKey As String = Nothing
        Private _homeTaskPaneToolKey As String = Nothing

        ''' <summary>
        ''' Menu settings read by the deserialization constructor. OnDeserializationBase applies
        ''' them to the navigation menu tool and then clears this reference.
        ''' </summary>
        Private serializedMenuSettings As MenuSettings = Nothing

        ''' <summary>
        ''' Tracks whether the pager's content control has focus. It is set on Enter and cleared on
        ''' Leave or when the control is disposed.
        ''' </summary>
        Private _wasEnterInvokedForContentControl As Boolean = False

        ''' <summary>
        ''' Measurements cached by OnResizeBegin and cleared by OnResizeEnd, so a resize drag does
        ''' not remeasure the header toolbar on every step.
        ''' </summary>
        Private cachedMinimumHeaderWidth As Integer = UltraTaskPaneToolbar.CachedValueIsNotSet
        Private cachedHeaderHeight As Integer = UltraTaskPaneToolbar.CachedValueIsNotSet

        ' Cache the current history list before the toolbar was added to any mdi 
        ' merges. We'll store this in the cloned toolbar.
        '
        Private snapShotMdiMergedHistoryList As HistoryList = Nothing

        ' Cache the history list before the toolbar was added to any mdi 
        ' merges. 
        '
        Private snapShotNonMdiMergeHistoryList As HistoryList = Nothing

        Private _toolResizeMode As TaskPaneToolResizeMode = TaskPaneToolResizeMode.Default

#End Region ' Private Variables

#Region "Constructors"

        ''' <summary>
        ''' Creates an empty toolbar. Once a manager is attached, OnToolAddedToCollection fills in
        ''' the selected and home tools as tools are added.
        ''' </summary>
        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Reads each known entry by name and ignores unknown ones, so absent entries keep the
            ' field defaults. Appearance holders read here are not hooked for change notification;
            ' OnDeserializationBase does that once the graph is complete. The two history entries
            ' restore the MDI snapshot and the regular history separately, and the tool keys stay
            ' pending until a manager can resolve them.
            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "Appearance"
                        Me._appearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "NavigationButtonAreaAppearance"
                        Me.navigationButtonAreaAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "ActiveCaptionAppearance"
                        Me.activeCaptionAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "ScrollButtonAppearance"
                        Me.scrollButtonAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "HotTrackScrollButtonAppearance"
                        Me.hotTrackScrollButtonAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "AllowResize"
                        Me._allowResize = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me._allowResize), Boolean)
                    Case "AllowNavigationViaMenu"
                        Me._allowNavigationViaMenu = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowNavigationViaMenu), DefaultableBoolean)
                    Case "DockedContentExtent"
                        Me._dockedContentExtent = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me._dockedContentExtent), Int32)
                    Case "DockedContentExtentMin"
                        Me._dockedContentExtentMin = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Int32), Me._dockedContentExtentMin), System.Int32)
                    Case "DockedContentExtentMax"
                        Me._dockedContentExtentMax = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me._dockedContentExtentMax), Int32)
                    Case "FloatingContentSize"
                        Me._floatingContentSize = DirectCast(Utils.DeserializeProperty(entry, GetType(Size), Me._floatingContentSize), Size)
                    Case "FloatingContentSizeMin"
                        Me._floatingContentSizeMin = DirectCast(Utils.DeserializeProperty(entry, GetType(Size), Me._floatingContentSizeMin), Size)
                    Case "FloatingContentSizeMax"
                        Me._floatingContentSizeMax = DirectCast(Utils.DeserializeProperty(entry, GetType(Size), Me._floatingContentSizeMax), Size)
                    Case "HomeTaskPaneToolKey"
                        Me._homeTaskPaneToolKey = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me._homeTaskPaneToolKey), String)
                    Case "SelectedTaskPaneToolKey"
                        Me._selectedTaskPaneToolKey = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me._selectedTaskPaneToolKey), String)
                    Case "NavigationButtonStyle"
                        Me._navigationButtonStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(NavigationButtonStyle), Me._navigationButtonStyle), NavigationButtonStyle)
                    Case "NavigationMenuSettings"
                        Me.serializedMenuSettings = DirectCast(Utils.DeserializeProperty(entry, GetType(MenuSettings), Me.serializedMenuSettings), MenuSettings)
                    Case "ShowHomeButton"
                        Me._showHomeButton = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showHomeButton), DefaultableBoolean)
                    Case "ToolResizeMode"
                        Me._toolResizeMode = DirectCast(Utils.DeserializeProperty(entry, GetType(TaskPaneToolResizeMode), Me._toolResizeMode), TaskPaneToolResizeMode)
                    Case "MdiMergedHistoryList"
                        Me.snapShotMdiMergedHistoryList = DirectCast(Utils.DeserializeProperty(entry, GetType(HistoryList), Me.snapShotMdiMergedHistoryList), HistoryList)
                    Case "HistoryList"
                        Me._history = DirectCast(Utils.DeserializeProperty(entry, GetType(HistoryList), Me._history), HistoryList)

                End Select
            Next entry
        End Sub

#End Region ' Constructors

#Region "Public Properties"

        ''' <summary>
        ''' Returns or sets a value which determines the resolved appearance for the  element. 
        ''' </summary>
        ''' <remarks>
        '''    <p class="note"><b>Note: </b>Once you set the Appearance, don't change that appearance instance over time 
        '''    as it may effect the appearance for other controls/objects that share that same appearance instance.</p>
        ''' </remarks> 
        ''' <seealso cref="UltraToolbarsManager.Style"></seealso>
        ''' <seealso cref="UltraToolbarsManager.TaskPaneToolbarStyles"></seealso>
        <LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_Appearance")> _
        Public Property Appearance() As AppearanceBase
            Get
                ' Reading the property creates an empty holder on demand. Code that only needs to
                ' test whether an appearance is set should use HasAppearance, which does not
                ' allocate.
                If Me._appearanceHolder Is Nothing Then
                    Me.CreateAppearanceHolder(Me._appearanceHolder)
                End If

                Return Me._appearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' SetAppearanceHolder skips the assignment when the holder already holds this very
                ' instance. The change notification is raised in either case.
                Me.SetAppearanceHolder(Me._appearanceHolder, value)
                Me.NotifyPropChange(PropertyIds.Appearance)
            End Set
        End Property

        ''' <summary>
        ''' Returns a value that indicates if the UltraTaskPaneToolbar has a valid appearance defined for it.
        ''' </summary>
        ''' <seealso cref="Appearance"></seealso>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return (Not Me._appearanceHolder Is Nothing AndAlso Me._appearanceHolder.HasAppearance)
            End Get
        End Property

        ''' <summary>
        ''' The holder is persisted only when it reports content worth writing. GetObjectData uses
        ''' this same test before writing the Appearance entry.
        ''' </summary>
        Protected Function ShouldSerializeAppearance() As Boolean
            Return (Not Me._appearanceHolder Is Nothing AndAlso Me._appearanceHolder.ShouldSerialize())
        End Function

        ''' <summary>
        ''' Resets the Appearance to its default values
        ''' </summary>
        ''' <seealso cref="Appearance"></seealso>
        Public Sub ResetAppearance()
            ' Nothing is reset or notified when no appearance is defined, so resetting an
            ' untouched toolbar raises no change notification.
            If Me.HasAppearance Then
                Me._appearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

        ''' <summary>
        ''' Returns or sets a value which determines the resolved appearance for the area of the toolbar which contains the navigation menu
        ''' and the back and forward navigation buttons. 
        ''' </summary>
        ''' <remarks>
        '''    <p class="body">If this appearance is not defined with a Background color, the background color of the navigation area 
        '''    is resolved using the color table of the toolbars manager.</p>
        ''' </remarks> 
        ''' <seealso cref="UltraToolbarsManager.Style"></seealso>
        <LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_NavigationButtonAreaAppearance")> _
        Public Property NavigationButtonAreaAppearance() As AppearanceBase
            Get
                ' Same lazy-creation pattern as Appearance. ResolveNavigationAreaAppearance checks
                ' HasNavigationButtonAreaAppearance first, so resolving alone does not allocate
                ' this holder.
                If Me.navigationButtonAreaAppearanceHolder Is Nothing Then
                    Me.CreateAppearanceHolder(Me.navigationButtonAreaAppearanceHolder)
                End If

                Return Me.navigationButtonAreaAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearanceHolder(Me.navigationButtonAreaAppearanceHolder, value)
                Me.NotifyPropChange(PropertyIds.NavigationButtonAreaAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Returns a value that indicates if the UltraToolbar has a valid Appearance defined for it.
        ''' </summary>
        ''' <seealso cref="NavigationButtonAreaAppearance"></seealso>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasNavigationButtonAreaAppearance() As Boolean
            Get
                Return Not Me.navigationButtonAreaAppearanceHolder Is Nothing AndAlso Me.navigationButtonAreaAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeNavigationButtonAreaAppearance() As Boolean
            Return (Not Me.navigationButtonAreaAppearanceHolder Is Nothing AndAlso Me.navigationButtonAreaAppearanceHolder.ShouldSerialize())
        End Function

        ''' <summary>
        ''' Resets the navigationButtonAreaAppearance to its default values
        ''' </summary>
        ''' <seealso cref="NavigationButtonAreaAppearance"></seealso>
        Public Sub ResetNavigationButtonAreaAppearance()
            If Me.HasNavigationButtonAreaAppearance Then
                Me.navigationButtonAreaAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.NavigationButtonAreaAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Returns or sets a value which determines the resolved appearance for the navigation tools in the toolbar when the mouse is over the tool.
        ''' </summary>
        ''' <seealso cref="UltraToolbarsManager.TaskPaneToolbarStyles"></seealso>
        <LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_ActiveCaptionAppearance")> _
        Public Property ActiveCaptionAppearance() As AppearanceBase
            Get
                ' Same lazy pattern. OnSubObjectPropChanged reports changes from this holder's
                ' root appearance under ActiveCaptionAppearance.
                If Me.activeCaptionAppearanceHolder Is Nothing Then
                    Me.CreateAppearanceHolder(Me.activeCaptionAppearanceHolder)
                End If

                Return Me.activeCaptionAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearanceHolder(Me.activeCaptionAppearanceHolder, value)
                Me.NotifyPropChange(PropertyIds.ActiveCaptionAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Returns a value that indicates if the activeCaptionAppearance has a valid appearance defined for it.
        ''' </summary>
        ''' <seealso cref="ActiveCaptionAppearance"></seealso>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasActiveCaptionAppearance() As Boolean
            Get
                Return Not Me.activeCaptionAppearanceHolder Is Nothing AndAlso Me.activeCaptionAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeActiveCaptionAppearance() As Boolean
            Return (Not Me.activeCaptionAppearanceHolder Is Nothing AndAlso Me.activeCaptionAppearanceHolder.ShouldSerialize())
        End Function

        ''' <summary>
        ''' Resets the ActiveCaptionAppearance to its default values
        ''' </summary>
        ''' <seealso cref="ActiveCaptionAppearance"></seealso>
        Public Sub ResetActiveCaptionAppearance()
            If Me.HasActiveCaptionAppearance Then
                Me.activeCaptionAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.ActiveCaptionAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Returns or sets a value which determines the resolved appearance for the scroll buttons.
        ''' </summary>
        ''' <remarks>
        '''    <p class="note"><b>Note: </b>Once you set the Appearance for a Toolbar, don't change that appearance instance over time as 
        '''    it may effect the appearance for other controls/objects that share that same appearance instance.</p>
        ''' </remarks> 
        ''' <seealso cref="UltraToolbarsManager.Style"></seealso>
        <LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_ScrollButtonAppearance")> _
        Public Property ScrollButtonAppearance() As AppearanceBase
            Get
                ' The pager's scroll-button callback merges the underlying toolbar's value first
                ' and this toolbar's own value second.
                If Me.scrollButtonAppearanceHolder Is Nothing Then
                    Me.CreateAppearanceHolder(Me.scrollButtonAppearanceHolder)
                End If

                Return Me.scrollButtonAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearanceHolder(Me.scrollButtonAppearanceHolder, value)
                Me.NotifyPropChange(PropertyIds.ScrollButtonAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Returns a value that indicates if the scrollButtonAppearance has a valid appearance defined for it.
        ''' </summary>
        ''' <seealso cref="ScrollButtonAppearance"></seealso>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasScrollButtonAppearance() As Boolean
            Get
                Return Not Me.scrollButtonAppearanceHolder Is Nothing AndAlso Me.scrollButtonAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeScrollButtonAppearance() As Boolean
            Return (Not Me.scrollButtonAppearanceHolder Is Nothing AndAlso Me.scrollButtonAppearanceHolder.ShouldSerialize())
        End Function

        ''' <summary>
        ''' Resets the ScrollButtonAppearance to its default values
        ''' </summary>
        ''' <seealso cref="ScrollButtonAppearance"></seealso>
        Public Sub ResetScrollButtonAppearance()
            If Me.HasScrollButtonAppearance Then
                Me.scrollButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.ScrollButtonAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Returns or sets a value which determines the resolved appearance for the scroll buttons when the mouse is over the button.
        ''' </summary>
        ''' <remarks>
        '''    <p class="note"><b>Note: </b>Once you set the Appearance for a TaskPaneToolbar, don't change that appearance instance over time as 
        '''    it may effect the appearance for other controls/objects that share that same appearance instance.</p>
        ''' </remarks> 
        ''' <seealso cref="UltraToolbarsManager.Style"></seealso>
        <LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_HotTrackScrollButtonAppearance")> _
        Public Property HotTrackScrollButtonAppearance() As AppearanceBase
            Get
                ' Hot-tracked counterpart of ScrollButtonAppearance.
                ' OnResolvePagerHotTrackScrollButtonAppearance resolves it in the same order.
                If Me.hotTrackScrollButtonAppearanceHolder Is Nothing Then
                    Me.CreateAppearanceHolder(Me.hotTrackScrollButtonAppearanceHolder)
                End If

                Return Me.hotTrackScrollButtonAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearanceHolder(Me.hotTrackScrollButtonAppearanceHolder, value)
                Me.NotifyPropChange(PropertyIds.HotTrackScrollButtonAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Returns a value that indicates if the hotTrackScrollButtonAppearance has a valid appearance defined for it.
        ''' </summary>
        ''' <seealso cref="HotTrackScrollButtonAppearance"></seealso>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasHotTrackScrollButtonAppearance() As Boolean
            Get
                Return Not Me.hotTrackScrollButtonAppearanceHolder Is Nothing AndAlso Me.hotTrackScrollButtonAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeHotTrackScrollButtonAppearance() As Boolean
            Return (Not Me.hotTrackScrollButtonAppearanceHolder Is Nothing AndAlso Me.hotTrackScrollButtonAppearanceHolder.ShouldSerialize())
        End Function

        ''' <summary>
        ''' Resets the HotTrackScrollButtonAppearance to its default values
        ''' </summary>
        ''' <seealso cref="HotTrackScrollButtonAppearance"></seealso>
        Public Sub ResetHotTrackScrollButtonAppearance()
            If Me.HasHotTrackScrollButtonAppearance Then
                Me.hotTrackScrollButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.HotTrackScrollButtonAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Determines whether the navigation menu is displayed in the Header Toolbar.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The menu allows the user to easily navigate to any tool in the parent toolbar.</p>
        ''' </remarks>
        ''' <seealso cref="UltraTaskPaneToolbar.NavigationMenuSettings"/>
        ''' <seealso cref="UltraTaskPaneToolbar.AllowNavigationViaMenuResolved"/>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_AllowNavigationViaMenu")> _
        Public Property AllowNavigationViaMenu() As DefaultableBoolean
            Get
                Return Me._allowNavigationViaMenu
            End Get
            Set(ByVal value As DefaultableBoolean)
                ' Assigning the current value is a no-op, so VerifyCanBeModified runs, and can
                ' throw, only on a real change.
                If value <> Me._allowNavigationViaMenu Then
                    Me.VerifyCanBeModified()

                    Me._allowNavigationViaMenu = value
                    Me.NotifyPropChange(PropertyIds.AllowNavigationViaMenu)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowNavigationViaMenu() As Boolean
            Return Me._allowNavigationViaMenu <> DefaultableBoolean.Default
        End Function

        ''' <summary>
        ''' Assigns through the property so the usual verification and change notification run.
        ''' </summary>
        Public Sub ResetAllowNavigationViaMenu()
            Me.AllowNavigationViaMenu = DefaultableBoolean.Default
        End Sub

        ''' <summary>
        ''' Returns a boolean indicating whether a navigation menu will be displayed in the Header Toolbar.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The menu allows the user to easily navigate to any tool in the parent toolbar.</p>
        ''' </remarks>
        ''' <seealso cref="UltraTaskPaneToolbar.AllowNavigationViaMenu"/>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property AllowNavigationViaMenuResolved() As Boolean
            Get
                ' At design time, or before a manager is attached, the menu is reported as allowed
                ' whatever the setting, so it stays available for configuration.
                If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.IsDesignMode Then
                    Return True
                End If

                Select Case Me._allowNavigationViaMenu
                    Case DefaultableBoolean.True
                        Return True

                    Case DefaultableBoolean.False
                        Return False

                    Case Else ' Default
                        ' Default shows the menu only when more than one tool is visible. With a
                        ' single visible tool there is nothing else to navigate to.
                        Return Me.HasMultipleVisibleTaskPaneTools

                End Select
            End Get
        End Property

        ''' <summary>
        ''' Determines whether users at run time can resize the toolbar.
        ''' </summary>
        ''' <seealso cref="UltraTaskPaneToolbar.AllowResizeResolved"/>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_AllowResize")> _
        Public Property AllowResize() As Boolean
            Get
                Return Me._allowResize
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._allowResize Then
                    Me.VerifyCanBeModified()

                    Me._allowResize = value
                    Me.NotifyPropChange(PropertyIds.AllowResize)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowResize() As Boolean
            Return Not Me._allowResize = UltraTaskPaneToolbar.AllowResizeDefault
        End Function

        Public Sub ResetAllowResize()
            Me.AllowResize = UltraTaskPaneToolbar.AllowResizeDefault
        End Sub

        Friend ReadOnly Property AllowResizeResolved() As Boolean
            Get
                ' At design time resizing is allowed unless the toolbar is inherited, regardless
                ' of AllowResize. At run time, or without a manager, only AllowResize decides.
                Dim allowResizing As Boolean = Me.ToolbarsManager IsNot Nothing AndAlso Me.ToolbarsManager.IsDesignMode

                If allowResizing Then Return Not Me.Inherited
                Return Me._allowResize
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the extent of content area when the control is docked.
        ''' </summary>
        ''' <seealso cref="UltraTaskPaneToolbar.FloatingContentSize"/>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_DockedContentExtent")> _
        Public Property DockedContentExtent() As Int32
            Get
                Return Me._dockedContentExtent
            End Get
            Set(ByVal value As Int32)
                ' Only a real change is verified. Negative values throw, and neither
                ' DockedContentExtentMin nor DockedContentExtentMax is consulted by this setter.
                If value <> Me._dockedContentExtent Then
                    Me.VerifyCanBeModified()

                    If value < 0 Then
                        Throw New System.ArgumentOutOfRangeException("DockedContentExtentMax", value, _
                         String.Format(SR.GetString("LE_ArgumentOutOfRange_ValueTooLow"), "DockedContentExtentMax", UltraTaskPaneToolbar.DockedContentExtentMinMaxDefault))
                    End If

                    Me._dockedContentExtent = value
                    Me.NotifyPropChange(PropertyIds.DockedContentExtent)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeDockedContentExtent() As Boolean
            Return Not Me._dockedContentExtent = UltraTaskPaneToolbar.DockedContentExtentDefault
        End Function

        Public Sub ResetDockedContentExtent()
            Me.DockedContentExtent = UltraTaskPaneToolbar.DockedContentExtentDefault
        End Sub

        ''' <summary>
        ''' Gets or sets the number of pixels specifying a minimum value for
        ''' the <see cref="UltraTaskPaneToolbar.DockedContentExtent"/> when docked.
        ''' </summary>
        ''' <seealso cref="UltraTaskPaneToolbar.DockedContentExtent"/>
        ''' <seealso cref="UltraTaskPaneToolbar.DockedContentExtentMax"/>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_DockedContentExtentMin")> _
        Public Property DockedContentExtentMin() As System.Int32
            Get
                Return Me._dockedContentExtentMin
            End Get
            Set(ByVal value As System.Int32)

                ' Unlike DockedContentExtent, this setter verifies and notifies even when the
                ' value is unchanged. Negative values throw.
                Me.VerifyCanBeModified()

                If value < 0 Then
                    Throw New System.ArgumentOutOfRangeException("DockedContentExtentMax", value, _
                     String.Format(SR.GetString("LE_ArgumentOutOfRange_ValueTooLow"), "DockedContentExtentMax", UltraTaskPaneToolbar.DockedContentExtentMinMaxDefault))
                End If

                Me._dockedContentExtentMin = value
                Me.NotifyPropChange(PropertyIds.DockedContentExtentMin)
            End Set
        End Property

        Protected Function ShouldSerializeDockedContentExtentMin() As Boolean
            Return Not Me._dockedContentExtentMin = UltraTaskPaneToolbar.DockedContentExtentMinMaxDefault
        End Function

        Public Sub ResetDockedContentExtentMin()
            Me.DockedContentExtentMin = UltraTaskPaneToolbar.DockedContentExtentMinMaxDefault
        End Sub

        ''' <summary>
        ''' Gets or sets the number of pixels specifying a maximum value for
        ''' the <see cref="UltraTaskPaneToolbar.DockedContentExtent"/> when docked.
        ''' </summary>
        ''' <seealso cref="UltraTaskPaneToolbar.DockedContentExtent"/>
        ''' <seealso cref="UltraTaskPaneToolbar.DockedContentExtentMin"/>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_DockedContentExtentMax")> _
        Public Property DockedContentExtentMax() As Int32
            Get
                Return Me._dockedContentExtentMax
            End Get
            Set(ByVal value As Int32)

                Me.VerifyCanBeModified()

                If value < 0 Then
                    Throw New System.ArgumentOutOfRangeException("DockedContentExtentMax", value, _
                     String.Format(SR.GetString("LE_ArgumentOutOfRange_ValueTooLow"), "DockedContentExtentMax", UltraTaskPaneToolbar.DockedContentExtentMinMaxDefault))
                End If

                Me._dockedContentExtentMax = value
                Me.NotifyPropChange(PropertyIds.DockedContentExtentMax)
            End Set
        End Property

        Protected Function ShouldSerializeDockedContentExtentMax() As Boolean
            Return Not Me._dockedContentExtentMax = UltraTaskPaneToolbar.DockedContentExtentMinMaxDefault
        End Function

        Public Sub ResetDockedContentExtentMax()
            Me.DockedContentExtentMax = UltraTaskPaneToolbar.DockedContentExtentMinMaxDefault
        End Sub

        ''' <summary>
        ''' Returns or sets the size of the content of the toolbar when it is dragged off
        ''' of a docking area and becomes floating.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The height of the header area is added to it to determine the floating size of the toolbar.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
        RefreshProperties(System.ComponentModel.RefreshProperties.Repaint), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_FloatingContentSize")> _
        Public Property FloatingContentSize() As Size
            Get
                Return Me._floatingContentSize
            End Get
            Set(ByVal value As Size)
                ' The value is stored and notified even when unchanged. A negative width or height
                ' throws.
                Me.VerifyCanBeModified()

                If value.Width < 0 OrElse value.Height < 0 Then
                    Throw New System.ArgumentOutOfRangeException("FloatingContentSize", value, _
                     String.Format(SR.GetString("LE_ArgumentOutOfRange_ValueTooLow"), _
                     "FloatingContentSize", Size.Empty))
                End If

                ' Clear the settings since we are setting the content extent
                MyBase.InternalSetFloatingSize(Size.Empty)
                ' The base version is called directly, skipping this class's override, so clearing
                ' the base floating size does not also rewrite _floatingContentSize. With the base
                ' size empty, CalculateFloatingWindowSize rebuilds the window size from this
                ' content size.
                Me._floatingContentSize = value
                Me.NotifyPropChange(PropertyIds.FloatingContentSize)
            End Set
        End Property

        Protected Function ShouldSerializeFloatingContentSize() As Boolean
            Return Not Me._floatingContentSize = UltraTaskPaneToolbar.FloatingContentSizeDefault
        End Function

        Public Sub ResetFloatingContentSize()
            Me.FloatingContentSize = UltraTaskPaneToolbar.FloatingContentSizeDefault
        End Sub

        ''' <summary>
        ''' Gets or sets a value which specifies the minimum size for the content of the control when it is floating.
        ''' </summary>
        ''' <seealso cref="UltraTaskPaneToolbar.FloatingContentSizeMax"/>
        ''' <seealso cref="UltraTaskPaneToolbar.FloatingContentSize"/>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_FloatingContentSizeMin")> _
        Public Property FloatingContentSizeMin() As Size
            Get
                Return Me._floatingContentSizeMin
            End Get
            Set(ByVal value As Size)
                ' Bounds are stored as given. A zero component leaves that dimension unbounded in
                ' EnforceFloatingSizeMinMax and CalculateFloatingWindowSize; for example, (0, 200)
                ' limits only the height.
                If value <> Me._floatingContentSizeMin Then

                    If value.Width < 0 OrElse value.Height < 0 Then
                        Throw New System.ArgumentOutOfRangeException("FloatingContentSizeMin", value, _
                         String.Format(SR.GetString("LE_ArgumentOutOfRange_ValueTooLow"), _
                         "FloatingContentSizeMin", Size.Empty))
                    End If

                    Me._floatingContentSizeMin = value
                    Me.NotifyPropChange(PropertyIds.FloatingContentSizeMin)

                End If
            End Set
        End Property

        Protected Function ShouldSerializeFloatingContentSizeMin() As Boolean
            Return Not Me._floatingContentSizeMin = UltraTaskPaneToolbar.FloatingContentSizeDefault
        End Function

        Public Sub ResetFloatingContentSizeMin()
            Me.FloatingContentSizeMin = UltraTaskPaneToolbar.FloatingContentSizeDefault
        End Sub

        ''' <summary>
        ''' Gets or sets a value which specifies the maximum size for the content of the control when it is floating.
        ''' </summary>
        ''' <seealso cref="UltraTaskPaneToolbar.FloatingContentSizeMin"/>
        ''' <seealso cref="UltraTaskPaneToolbar.FloatingContentSize"/>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTaskPaneToolbar_P_FloatingContentSizeMax")> _
        Public Property FloatingContentSizeMax() As Size
            Get
                Return Me._floatingContentSizeMax
            End Get
            Set(ByVal value As Size)
                ' Same rules as FloatingContentSizeMin. No check ties the max to the min, so each
                ' bound is applied on its own.
                If value <> Me._floatingContentSizeMax Then
                    If value.Width < 0 OrElse value.Height < 0 Then
                        Throw New System.ArgumentOutOfRangeException("FloatingContentSizeMax", value, _
                         String.Format(SR.GetString("LE_ArgumentOutOfRange_ValueTooLow"), _
                         "FloatingContentSizeMax", Size.Empty))
                    End If

                    Me._floatingContentSizeMax = value
                    Me.NotifyPropChange(PropertyIds.FloatingContentSizeMax)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeFloatingContentSizeMax() As Boolean
            Return Not Me._floatingContentSizeMax = UltraTaskPaneToolbar.FloatingContentSizeDefault
        End Function

        Public Sub ResetFloatingContentSizeMax()
            Me.FloatingContentSizeMax = UltraTaskPaneToolbar.FloatingContentSizeDefault
        End Sub

        ''' <summary>
        ''' Returns or sets the TaskPaneTool that is designated as the home tool.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The home tool is displayed when the home navigation button is clicked. It can be the SelectedTaskPaneTool or
        ''' any other visible TaskPaneTool instance in the UltraTaskPaneToolbar's Tools.
        ''' </p>
        ''' </remarks>
        ''' <seealso cref="UltraTaskPaneToolbar.HomeTaskPaneToolKey"/>
        ''' <seealso cref="UltraTaskPaneToolbar.SelectedTaskPaneTool"/>
        <LocalizedCategory("LC_Behavior"), _
        Editor(GetType(TaskPaneToolPropertyUITypeEditor), GetType(UITypeEditor)), _
        TypeConverter(GetType(TaskPaneToolPropertyTypeConverter)), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_HomeTaskPaneTool")> _
        Public Property HomeTaskPaneTool() As ToolBase
            Get
                Return Me._homeTaskPaneTool
            End Get
            Set(ByVal value As ToolBase)
                ' Reference comparison. Assigning the same instance does nothing, while a
                ' different instance with the same key still goes through validation and mapping.
                If Not (Me._homeTaskPaneTool Is value) Then

                    ' Accepts a TaskPaneTool, a tool whose UnderlyingTool is a TaskPaneTool, or an
                    ' MDI merge placeholder that has no underlying tool yet. Anything else throws
                    ' an ArgumentException.
                    If Not value Is Nothing AndAlso Not (TypeOf value Is TaskPaneTool) AndAlso Not (TypeOf value.UnderlyingTool Is TaskPaneTool) Then
                        If Not (TypeOf value Is MdiMergePlaceholderTool) OrElse Not value.UnderlyingTool Is Nothing Then
                            Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_125", "HomeTaskPaneTool"))
                        End If
                    End If

                    If Not value Is Nothing Then
                        ' Looks the key up in this toolbar's Tools and swaps in that instance, so
                        ' a same-keyed tool from another collection is replaced by the local one.
                        ' With a manager an unknown key throws; without one the passed instance is
                        ' kept as is.
                        Dim index As Integer = Me.Tools.IndexOf(value.Key)

                        If index < 0 AndAlso Not Me.ToolbarsManager Is Nothing Then
                            Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_126"))
                        End If

                        If index >= 0 Then value = Me.Tools(index)
                    End If

                    Me._homeTaskPaneTool = value
                    ' Clearing the pending key means the HomeTaskPaneToolKey getter reports the
                    ' tool's own key from now on.
                    Me._homeTaskPaneToolKey = Nothing
                    Me.VerifyNavigateButtonState()
                    Me.NotifyPropChange(PropertyIds.HomeTaskPaneTool)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Decides whether GetObjectData writes HomeTaskPaneToolKey. A key still waiting to be
        ''' resolved, with no tool assigned, is not written.
        ''' </summary>
        Protected Function ShouldSerializeHomeTaskPaneTool() As Boolean
            Return Me.HomeTaskPaneTool IsNot Nothing
        End Function

        ''' <summary>
        ''' Returns the key of the home <see cref="TaskPaneTool"/>.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property is used in serialization.</p>
        ''' </remarks>
        ''' <seealso cref="UltraTaskPaneToolbar.HomeTaskPaneTool"/>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        DefaultValue(DirectCast(Nothing, String)), _
        EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Property HomeTaskPaneToolKey() As String
            Get
                ' A resolved tool's key takes precedence over any pending key.
                If Not Me._homeTaskPaneTool Is Nothing Then
                    Return Me._homeTaskPaneTool.Key
                Else
                    Return Me._homeTaskPaneToolKey
                End If
            End Get
            Set(ByVal value As String)
                ' The key stays pending until InitializeSerializedToolsFromKey finds it in Tools.
                ' With no manager, or no such tool, it remains and the getter returns it.
                Me._homeTaskPaneToolKey = value
                Me.InitializeSerializedToolsFromKey()
            End Set
        End Property

        ''' <summary>
        ''' Returns a boolean determining if the current toolbar is the active toolbar in its Toolbars Manager.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsActive() As Boolean
            Get
                ' Without a manager the toolbar is not active. Otherwise the manager decides.
                If Me.ToolbarsManager Is Nothing Then Return False

                Return Me.ToolbarsManager.IsTaskPaneToolbarActive(Me)
            End Get
        End Property

        ''' <summary>
        ''' Returns or sets a value that determines the navigation buttons in the navigation area of the toolbar.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The navigation buttons determine whether users can move to the previous or subsequent TaskPaneTool visible in the toolbar.
        ''' The navigation buttons can be viewed as the forward and back navigation buttons on a web browser.</p>
        ''' <p class="body">When set to "Linear", the navigation buttons are enabled based on the visibility of TaskPaneTool before the 
        ''' SelectedTaskPaneTool or after the SelectedTaskPaneTool. When set to "History" the navigation buttons reflect the most recently selected
        ''' TaskPaneTool instances.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_NavigationButtonStyle")> _
        Public Property NavigationButtonStyle() As NavigationButtonStyle
            Get
                Return Me._navigationButtonStyle
            End Get
            Set(ByVal value As NavigationButtonStyle)
                If Me._navigationButtonStyle <> value Then
                    ' This setter does no VerifyCanBeModified check. Undefined enum values throw,
                    ' and the navigation button enabled states are recomputed before the change is
                    ' notified.
                    If Not [Enum].IsDefined(GetType(NavigationButtonStyle), value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException("NavigationButtonStyle", CInt(value), GetType(NavigationButtonStyle))
                    End If

                    Me._navigationButtonStyle = value
                    Me.VerifyNavigateButtonState()
                    Me.NotifyPropChange(PropertyIds.NavigationButtonStyle)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns a value that determines the navigation buttons in the navigation area of the toolbar.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If the NavigationButtonStyle is "Default", the navigation buttons are not displayed at run time when there is only one visible 
        ''' tool in the toolbar; otherwise the style "History" is used.</p>
        ''' </remarks>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property NavigationButtonStyleResolved() As NavigationButtonStyle
            Get
                ' An explicit style is returned unchanged. For Default, a run-time toolbar with a
                ' manager and at most one visible tool gets None, hiding back and forward. Every
                ' other case, including design time and the no-manager case, gets History.
                If Me._navigationButtonStyle <> UltraWinToolbars.NavigationButtonStyle.Default Then
                    Return Me._navigationButtonStyle
                End If

                If Not Me.ToolbarsManager Is Nothing AndAlso Not Me.ToolbarsManager.IsDesignMode AndAlso Not Me.HasMultipleVisibleTaskPaneTools Then
                    Return UltraWinToolbars.NavigationButtonStyle.None
                End If

                Return UltraWinToolbars.NavigationButtonStyle.History

            End Get
        End Property

        Protected Function ShouldSerializeNavigationButtonStyle() As Boolean
            Return Me.NavigationButtonStyle <> UltraWinToolbars.NavigationButtonStyle.Default
        End Function

        Public Sub ResetNavigationButtonStyle()
            Me.NavigationButtonStyle = UltraWinToolbars.NavigationButtonStyle.Default
        End Sub

        ''' <summary>
        ''' Returns a reference to the <see cref="MenuSettings"/> object for the navigation menu.
        ''' </summary>
        ''' <seealso cref="TaskPaneToolbarMenuTool"/>
        <LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_NavigationMenuSettings")> _
        Public ReadOnly Property NavigationMenuSettings() As MenuSettings
            Get
                ' Reading the settings creates the navigation menu tool if it does not exist yet.
                Return Me.NavigationMenuTool.Settings
            End Get
        End Property

        ''' <summary>
        ''' Tests the field rather than NavigationMenuSettings, so checking for serialization does
        ''' not create the menu tool.
        ''' </summary>
        Protected Function ShouldSerializeNavigationMenuSettings() As Boolean
            Return Not Me._navigationMenuTool Is Nothing AndAlso Me._navigationMenuTool.ShouldSerializeSettings()
        End Function

        Public Sub ResetNavigationMenuSettings()

            If Not Me._navigationMenuTool Is Nothing Then
                Me._navigationMenuTool.ResetSettings()
            End If
        End Sub

        ''' <summary>
        ''' Determines the scrolling position of the content area.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public Property ScrollPosition() As Integer
            Get
                ' Reading does not create the pager, and reports 0 when there is none. Writing
                ' goes through PagerInfo, which creates the pager if needed.
                If Me._pagerInfo Is Nothing Then
                    Return 0
                End If

                Return Me.PagerInfo.Position
            End Get
            Set(ByVal value As Integer)
                If Me.PagerInfo.Position <> value Then

                    Me.PagerInfo.Position = value

                    ' The dock area's child elements are dirtied so the content is laid out again
                    ' at the new scroll position.
                    If Not Me.ToolbarsManager Is Nothing Then
                        Dim dockArea As UltraToolbarsDockArea = Me.ToolbarsManager.GetToolbarDockArea(Me)
                        dockArea.DirtyChildElements()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the scrolling position minimum value
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ScrollPositionMinimum() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Returns the scrolling position maximum value (depends on the size of the content
        ''' and the size of the toolbar)
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ScrollPositionMaximum() As Integer
            Get
                Return Me.PagerInfo.MaximumScrollPosition
            End Get
        End Property

        ''' <summary>
        '''  Returns or sets the <see cref="TaskPaneTool"/> that is currently visible in the toolbar.
        ''' </summary>
        ''' <seealso cref="UltraToolbarsManager.ActiveTaskPaneToolbar"/>
        ''' <seealso cref="UltraTaskPaneToolbar.SelectedTaskPaneToolKey"/>
        <TypeConverter(GetType(TaskPaneToolPropertyTypeConverter)), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTaskPaneToolbar_P_SelectedTaskPaneTool"), _
        Editor(GetType(TaskPaneToolPropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property SelectedTaskPaneTool() As ToolBase
            Get
                Return Me._selectedTaskPaneTool
            End Get
            Set(ByVal value As ToolBase)
                ' The setter goes through SetSelectedTaskPaneTool with cancellation allowed, so a
                ' BeforeTaskPaneToolSelected handler can veto the change. The control is focused
                ' only while the toolbar is active.
                Me.SetSelectedTaskPaneTool(value, True)
            End Set
        End Property

        Protected Function ShouldSerializeSelectedTaskPaneTool() As Boolean
            Return Not Me.SelectedTaskPaneTool Is Nothing
        End Function

        ''' <summary>
        ''' Returns the key of the <see cref="TaskPaneTool">currently visible TaskPaneTool instance</see> in the toolbar.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property is used in serialization.</p>
        ''' </remarks>
        ''' <seealso cref="UltraTaskPaneToolbar.SelectedTaskPaneTool"/>
        <DefaultValue(DirectCast(Nothing, String)), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        EditorBrowsable(EditorBrowsableState.Advanced), _
        Browsable(False)> _
        Public Property SelectedTaskPaneToolKey() As String
            Get
                If Not Me._selectedTaskPaneTool Is Nothing Then
                    Return Me._selectedTaskPaneTool.Key
                Else
                    Return Me._selectedTaskPaneToolKey
                End If
            End Get
            Set(ByVal value As String)
                ' As with HomeTaskPaneToolKey, the key is held until it can be resolved against
                ' Tools. The selection path clears it again once a tool is assigned.
                Me._selectedTaskPaneToolKey = value
                Me.InitializeSerializedToolsFromKey()
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets a value that determines whether the toolbar header area contains a home button.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The home button, when clicked, navigates to the <see cref="UltraTaskPaneToolbar.HomeTaskPaneTool"/>.</p>
        ''' <p class="body">When the ShowHomeButton is set to default, then the home button is not displayed when the toolbars manager's style is
        ''' "OfficeXP" or "Office2000". When this property is explicitly set to true then the button is always displayed.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTaskPaneToolbar_P_ShowHomeButton")> _
        Public Property ShowHomeButton() As DefaultableBoolean
            Get
                Return Me._showHomeButton
            End Get
            Set(ByVal value As DefaultableBoolean)
                ' Only a real change is verified, validated and notified. Undefined enum values
                ' throw InvalidEnumArgumentException.
                If Me._showHomeButton <> value Then
                    Me.VerifyCanBeModified()

                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException("ShowHomeButton", CInt(value), GetType(DefaultableBoolean))
                    End If

                    Me._showHomeButton = value
                    Me.NotifyPropChange(PropertyIds.ShowHomeButton)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeShowHomeButton() As Boolean
            Return Me.ShowHomeButton <> DefaultableBoolean.Default
        End Function

        Public Sub ResetShowHomeButton()
            Me.ShowHomeButton = DefaultableBoolean.Default
        End Sub

        ''' <summary>
        ''' Returns a boolean indicating whether the toolbar displays a home button.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ShowHomeButtonResolved() As Boolean
            Get
                ' An explicit True or False wins. For Default: no manager gives False, and a
                ' run-time toolbar with at most one visible tool gives False. Otherwise the
                ' OfficeXP and Office2000 styles hide the button and every other style shows it.
                If Me._showHomeButton <> DefaultableBoolean.Default Then
                    Return Me._showHomeButton = DefaultableBoolean.True

                ElseIf Me.ToolbarsManager Is Nothing Then
                    Return False
                End If

                If Not Me.ToolbarsManager.IsDesignMode AndAlso Not Me.HasMultipleVisibleTaskPaneTools Then
                    Return False
                End If

                Select Case Me.ToolbarsManager.Style
                    Case ToolbarStyle.OfficeXP, ToolbarStyle.Office2000
                        Return False

                    Case Else
                        Return True

                End Select
            End Get
        End Property

        ''' <summary>
        ''' Determines the resize behavior of a <see cref="TaskPaneTool"/> that 
        ''' contains a control <see cref="TaskPaneTool.Control"/> after it 
        ''' has been initialized.
        ''' </summary>
        ''' <seealso cref="TaskPaneTool.ResizeMode"></seealso>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTaskPaneToolbar_P_ToolResizeMode")> _
        Public Property ToolResizeMode() As TaskPaneToolResizeMode
            Get
                Return Me._toolResizeMode
            End Get
            Set(ByVal value As TaskPaneToolResizeMode)
                If Me._toolResizeMode <> value Then
                    Me.VerifyCanBeModified()

                    If Not [Enum].IsDefined(GetType(TaskPaneToolResizeMode), value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException("ToolResizeMode", CInt(value), GetType(TaskPaneToolResizeMode))
                    End If

                    Me._toolResizeMode = value
                    Me.NotifyPropChange(PropertyIds.ToolResizeMode)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeToolResizeMode() As Boolean
            Return Me.ToolResizeMode <> TaskPaneToolResizeMode.Default
        End Function

        Public Sub ResetToolResizeMode()
            Me.ToolResizeMode = TaskPaneToolResizeMode.Default
        End Sub

#End Region ' Public Properties

#Region "Friend Properites"

        Friend ReadOnly Property CloseButtonTool() As ToolbarCloseButtonTool
            Get
                ' Created once on first access, with this toolbar as its owner.
                If Me._closeButtonTool Is Nothing Then
                    Me._closeButtonTool = New ToolbarCloseButtonTool(Me)
                End If
                Return Me._closeButtonTool
            End Get
        End Property

        Friend ReadOnly Property WasEnterInvokedForContentControl() As Boolean
            Get
                Return Me._wasEnterInvokedForContentControl
            End Get
        End Property

        Friend ReadOnly Property HeaderMenuCaption() As String
            Get
                ' The header shows either a label or a menu. When ShowHeaderLabelInToolbar is True
                ' the caption goes to HeaderLabelCaption and this returns Nothing; when it is
                ' False the roles are reversed.
                If Me.ShowHeaderLabelInToolbar Then
                    Return Nothing
                End If

                Return Me.SelectedToolHeaderCaption
            End Get
        End Property

        Friend ReadOnly Property HeaderLabelCaption() As String
            Get
                If Not Me.ShowHeaderLabelInToolbar Then
                    Return Nothing
                End If

                ' In the designer, an empty toolbar shows a placeholder prompt instead of a tool
                ' caption.
                If Me.ToolbarsManager IsNot Nothing AndAlso Me.ToolbarsManager.IsDesignMode AndAlso Me.Tools.Count = 0 Then
                    Return SR.GetString("NewToolPlaceHolderCaption")
                End If

                Return Me.SelectedToolHeaderCaption
            End Get
        End Property

        Friend ReadOnly Property HeaderMenuToolToolTipText() As String
            Get
                Return SR.GetString("TaskPaneNavigationMenuToolTip")
            End Get
        End Property

        Friend ReadOnly Property HeaderToolbar() As UltraToolbar
            Get
                If Me._headerToolbar Is Nothing Then
                    ' Built with this toolbar as owner and using its Settings. The
                    ' InternalSetToolbarSettings override and OnDeserializationBase keep those
                    ' settings in step afterwards.
                    Me._headerToolbar = New UltraToolbar(Me)
                    Me._headerToolbar.InternalSetToolbarSettings(Me.Settings)
                End If
                Return Me._headerToolbar
            End Get
        End Property

        Friend ReadOnly Property HeaderToolbarHeight() As Integer
            Get
                ' During a resize drag the value cached by OnResizeBegin is returned unchanged.
                If Me.cachedHeaderHeight <> UltraTaskPaneToolbar.CachedValueIsNotSet Then
                    Return Me.cachedHeaderHeight
                End If

                Dim toolbarHeight As Integer = Me.HeaderToolbar.Height

                ' With an MSColors table the header is at least 25 pixels high. A 22-pixel toolbar
                ' reports 25, while a 28-pixel one reports 28.
                If Me.ToolbarsManager IsNot Nothing AndAlso Me.ToolbarsManager.MSColors IsNot Nothing Then
                    Return Math.Max(25, toolbarHeight)
                End If

                Return toolbarHeight
            End Get
        End Property

        Friend ReadOnly Property HeaderAreaHeight() As Integer
            Get
                ' Example: a header of 25 plus 1 pixel of padding plus a 24-pixel navigation area,
                ' when shown, gives 50. Without the navigation area the result is 26.
                Dim areaHeight As Integer = Me.HeaderToolbarHeight + UltraTaskPaneToolbar.PreContentAreaPaddingY

                If Me.ShowNavigationArea Then
                    areaHeight += Me.NavigationAreaHeight
                End If

                Return areaHeight
            End Get
        End Property

        Friend ReadOnly Property InternalDockedContentExtent() As Integer
            Get
                Return Me._dockedContentExtent
            End Get
        End Property

        Friend ReadOnly Property NavigationAreaHeight() As Integer
            Get
                ' The area is as tall as the home navigation tool's minimum height. Reading it
                ' creates that tool if needed.
                Return Me.NavigateHomeTool.MinimumSize.Height
            End Get
        End Property

        Friend ReadOnly Property NavigationAreaWidth() As Integer
            Get
                ' Each shown tool adds 2 pixels plus its width, a tool that starts a group adds an
                ' 8-pixel separator, and 3 + 5 pixels of padding are added at the end. Example:
                ' back 20, forward 20 starting a group, and home 20 starting a group give 22, then
                ' 52, then 82, then 90.
                Dim areaWidth As Integer = 0

                If Me.ShowNextPreviousButtons Then
                    areaWidth += PreNavigationToolSpacing + Me.NavigatePreviousTool.CalculateLogicalSizeOfToolInstance().Width

                    If Me.NavigateNextTool.IsFirstInGroupResolved Then
                        areaWidth += PreNavigationSeparatorSpacing + NavigationSeparatorWidth + PostNavigationSeparatorSpacing
                    End If

                    areaWidth += PreNavigationToolSpacing + Me.NavigateNextTool.CalculateLogicalSizeOfToolInstance().Width
                End If

                If Me.ShowHomeButtonResolved Then
                    ' The separator before the home tool is counted only when back and forward
                    ' were already counted.
                    If areaWidth <> 0 AndAlso Me.NavigateHomeTool.IsFirstInGroupResolved Then
                        areaWidth += PreNavigationSeparatorSpacing + NavigationSeparatorWidth + PostNavigationSeparatorSpacing
                    End If

                    areaWidth += PreNavigationToolSpacing + Me.NavigateHomeTool.CalculateLogicalSizeOfToolInstance().Width
                End If

                areaWidth += PreNavigationButtonPadding + PostNavigationButtonPadding

                Return areaWidth
            End Get
        End Property

        Friend ReadOnly Property NavigateHomeTool() As TaskPaneNavigationTool
            Get
                If Me._navigateHomeTool Is Nothing Then
                    Me._navigateHomeTool = New TaskPaneNavigationTool(Me, TaskPaneNavigationToolType.Home)
                    ' Starts a group, so NavigationAreaWidth counts a separator before it.
                    Me._navigateHomeTool.InstanceProps.IsFirstInGroup = True
                    Me._navigateHomeTool.SharedProps.Enabled = Me.CanNavigateToHomeTool
                End If
                Return Me._navigateHomeTool
            End Get
        End Property

        Friend ReadOnly Property NavigatePreviousTool() As TaskPaneNavigationTool
            Get
                If Me._navigatePreviousTool Is Nothing Then
                    Me._navigatePreviousTool = New TaskPaneNavigationTool(Me, TaskPaneNavigationToolType.Back)
                    Me._navigatePreviousTool.InstanceProps.IsFirstInGroup = True
                    ' Initial enabled states come from the history. VerifyNavigateButtonState
                    ' updates them afterwards.
                    Me._navigatePreviousTool.SharedProps.Enabled = Me.History.CanMoveBack
                End If
                Return Me._navigatePreviousTool
            End Get
        End Property

        Friend ReadOnly Property NavigateNextTool() As TaskPaneNavigationTool
            Get
                If Me._navigateNextTool Is Nothing Then
                    Me._navigateNextTool = New TaskPaneNavigationTool(Me, TaskPaneNavigationToolType.Forward)
                    Me._navigateNextTool.InstanceProps.IsFirstInGroup = True
                    Me._navigateNextTool.SharedProps.Enabled = Me.History.CanMoveForward
                End If

                ' Recomputed on every access, so a style change takes effect at once. OfficeXP and
                ' Office2000 put no separator between back and forward; other styles do.
                If Me.ToolbarsManager IsNot Nothing Then
                    If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 OrElse Me.ToolbarsManager.Style = ToolbarStyle.OfficeXP Then
                        Me._navigateNextTool.InstanceProps.IsFirstInGroup = False
                    Else
                        Me._navigateNextTool.InstanceProps.IsFirstInGroup = True
                    End If
                End If

                Return Me._navigateNextTool
            End Get
        End Property

        Friend ReadOnly Property NavigationLabelTool() As TaskPaneToolbarLabelTool
            Get
                If Me._navigationLabelTool Is Nothing Then
                    Me._navigationLabelTool = New TaskPaneToolbarLabelTool(Me)
                    ' Changes from the label are passed to this toolbar's sub-object handler, and
                    ' OnSubObjectPropChanged returns early for anything whose source is this
                    ' label.
                    AddHandler Me._navigationLabelTool.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me._navigationLabelTool.SharedProps.Spring = True
                End If
                Return Me._navigationLabelTool
            End Get
        End Property

        Friend ReadOnly Property NavigationMenuTool() As TaskPaneToolbarMenuTool
            Get
                If Me._navigationMenuTool Is Nothing Then
                    Me._navigationMenuTool = New TaskPaneToolbarMenuTool(Me)
                    AddHandler Me._navigationMenuTool.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me._navigationMenuTool.SharedProps.Spring = True

                    ' Horizontal docking caps the menu width. OnObjectPropChanged reapplies or
                    ' clears this cap whenever the docked position changes later.
                    Select Case Me.DockedPosition
                        Case UltraWinToolbars.DockedPosition.Top, _
                         UltraWinToolbars.DockedPosition.Bottom
                            Me._navigationMenuTool.SharedProps.MaxWidth = UltraTaskPaneToolbar.MaxHorizontalDockedMenuWidth
                    End Select

                    Me._navigationMenuTool.InstanceProps.IsFirstInGroup = True
                    ' The menu is given this toolbar's Tools as the list of tools it offers.
                    Me._navigationMenuTool.InternalSetTools(Me.Tools)
                End If
                Return Me._navigationMenuTool
            End Get
        End Property

        Friend ReadOnly Property MaximumDockedExtent() As Integer
            Get
                ' A maximum of 0 means no limit. Otherwise top or bottom docking adds the header
                ' height, and AllowResize adds the splitter. Example: top, header 25, max 300,
                ' resizable gives 328; the same toolbar docked left gives 303.
                If Me._dockedContentExtentMax = 0 Then
                    Return Integer.MaxValue
                End If

                Dim extent As Integer = 0

                Select Case Me.DockedPosition
                    Case UltraWinToolbars.DockedPosition.Top, _
                     UltraWinToolbars.DockedPosition.Bottom
                        extent += Me.HeaderToolbarHeight
                End Select

                If Me.AllowResize Then extent += UltraTaskPaneToolbar.SplitterExtent

                extent += Me._dockedContentExtentMax

                Return extent
            End Get
        End Property

        Friend ReadOnly Property MinimumDockedExtent() As Integer
            Get
                ' Top or bottom uses the minimum plus the header height. Left or right uses the
                ' largest of the minimum, the minimum header width and, when shown, the navigation
                ' area width. Any other position uses the minimum alone. The splitter is added
                ' last if resizable. Example: left, min 0, header 120, navigation 90, resizable
                ' gives 123.
                Dim extent As Integer = Me._dockedContentExtentMin

                Select Case Me.DockedPosition
                    Case UltraWinToolbars.DockedPosition.Top, _
                     UltraWinToolbars.DockedPosition.Bottom
                        extent += Me.HeaderToolbarHeight

                    Case UltraWinToolbars.DockedPosition.Left, _
                     UltraWinToolbars.DockedPosition.Right
                        extent = Math.Max(extent, Me.MinimumHeaderToolbarWidth)

                        If Me.ShowNavigationArea Then
                            extent = Math.Max(extent, Me.NavigationAreaWidth)
                        End If
                End Select

                If Me.AllowResize Then extent += UltraTaskPaneToolbar.SplitterExtent

                Return extent
            End Get
        End Property

        Friend ReadOnly Property PagerContentControl() As Infragistics.Win.Pager.UltraPagerContentControl
            Get
                If Me.ToolbarsManager Is Nothing Then
                    Return Nothing
                End If

                Dim contentControl As Infragistics.Win.Pager.UltraPagerContentControl = Me.ToolbarsManager.GetToolbarPagerControl(Me)
                Return contentControl
            End Get
        End Property

        Friend ReadOnly Property PagerInfo() As Infragistics.Win.Pager.PagerInfo
            Get
                ' Built once with each pager event routed to this toolbar. OnDispose removes the
                ' same handlers before disposing the pager.
                If Me._pagerInfo Is Nothing Then
                    Me._pagerInfo = New Infragistics.Win.Pager.PagerInfo()
                    AddHandler Me._pagerInfo.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    AddHandler Me._pagerInfo.PositionInfoChanged, AddressOf Me.OnPagerPositionChanged
                    AddHandler Me._pagerInfo.Scrolling, AddressOf Me.OnPagerScrolling
                    AddHandler Me._pagerInfo.PagerControlResize, AddressOf Me.OnPagerInitializeControlSize
                    AddHandler Me._pagerInfo.PaintContentArea, AddressOf Me.OnPagerContentAreaPaint
                    Me._pagerInfo.ScrollButtonResolveCallback = New ResolveAppearanceCallback(AddressOf Me.OnResolvePagerScrollButtonAppearance)
                    Me._pagerInfo.HotTrackScrollButtonResolveCallback = New ResolveAppearanceCallback(AddressOf Me.OnResolvePagerHotTrackScrollButtonAppearance)
                End If

                ' The display style follows the manager's style on every access. Styles not listed
                ' here leave the previous display style in place.
                If Me.ToolbarsManager IsNot Nothing Then
                    Select Case Me.ToolbarsManager.Style
                        Case ToolbarStyle.Office2000
                            Me._pagerInfo.DisplayStyle = PagerDisplayStyle.Standard

                        Case ToolbarStyle.OfficeXP
                            Me._pagerInfo.DisplayStyle = PagerDisplayStyle.OfficeXP

                        Case ToolbarStyle.Office2003
                            Me._pagerInfo.DisplayStyle = PagerDisplayStyle.Office2003

                        Case ToolbarStyle.VisualStudio2005
                            Me._pagerInfo.DisplayStyle = PagerDisplayStyle.VisualStudio2005
                    End Select
                End If

                Return Me._pagerInfo
            End Get
        End Property

        Friend ReadOnly Property ShowHeaderLabelInToolbar() As Boolean
            Get
                ' A label replaces the navigation menu when the menu is not allowed, when there is
                ' no manager, when the designer shows the empty-toolbar prompt, or when the style
                ' is OfficeXP or Office2000.
                If Not Me.AllowNavigationViaMenuResolved Then
                    Return True
                End If

                If Me.ToolbarsManager Is Nothing Then
                    Return True
                End If

                If Me.ShowInsertNewToolMessage Then
                    Return True
                End If

                Select Case Me.ToolbarsManager.Style
                    Case ToolbarStyle.OfficeXP, ToolbarStyle.Office2000
                        Return True

                    Case Else
                        Return False
                End Select
            End Get
        End Property

        Friend ReadOnly Property ShowInsertNewToolMessage() As Boolean
            Get
                ' True only in the designer for a toolbar that has no tools.
                Return Me.ToolbarsManager IsNot Nothing AndAlso Me.ToolbarsManager.IsDesignMode AndAlso Me.Tools.Count = 0
            End Get
        End Property

        Friend ReadOnly Property ShowNavigationMenuInToolbar() As Boolean
            Get
                Return Me.AllowNavigationViaMenuResolved
            End Get
        End Property

        Friend ReadOnly Property ShowHomeButtonInToolbar() As Boolean
            Get
                ' The home button sits in the header only when there is no separate navigation
                ' area, so it appears in exactly one place.
                If Not Me.ShowHomeButtonResolved Then
                    Return False
                End If

                Return Not Me.ShowNavigationArea
            End Get
        End Property

        Friend ReadOnly Property ShowNavigationArea() As Boolean
            Get
                ' A separate navigation area exists only when the toolbar is not docked at the top
                ' or bottom, a manager with an MSColors table is present, and at least one
                ' navigation button is shown.
                If Me.DockedPosition = UltraWinToolbars.DockedPosition.Top OrElse Me.DockedPosition = UltraWinToolbars.DockedPosition.Bottom Then
                    Return False
                End If

                If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.MSColors Is Nothing Then
                    Return False
                End If

                Return Me.ShowHomeButtonResolved OrElse Me.ShowNextPreviousButtons
            End Get
        End Property

        Friend ReadOnly Property ShowNextPreviousButtons() As Boolean
            Get
                Return Me.NavigationButtonStyleResolved <> UltraWinToolbars.NavigationButtonStyle.None
            End Get
        End Property

        Friend ReadOnly Property ShowNextPreviousButtonInToolbar() As Boolean
            Get
                ' Back and forward sit in the header toolbar only when there is no navigation
                ' area. IsToolDisplayedInNavigationArea applies the opposite test.
                If Not Me.ShowNextPreviousButtons Then
                    Return False
                End If

                Return Not Me.ShowNavigationArea
            End Get
        End Property

        ''' <summary>
        ''' Returns the underlying <see cref="UltraTaskPaneToolbar"/> instance to which this instance refers to.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If this property returns null, then the toolbar is not a clone but an original instance.</p>
        ''' </remarks>
        Friend ReadOnly Property UnderlyingTaskPaneToolbar() As UltraTaskPaneToolbar
            Get
                ' null check when toolbars has not been initialized yet.
                If Me.UnderlyingToolbar Is Nothing OrElse Me.UnderlyingToolbar Is Me Then Return Nothing
                ' An original toolbar gets Nothing, so the appearance resolvers merge only its own
                ' settings. A clone gets its source when that source is a task pane toolbar.
                Return TryCast(Me.UnderlyingToolbar, UltraTaskPaneToolbar)
            End Get
        End Property

#End Region ' Friend Properites

#Region "Private Properites"

        Private ReadOnly Property ActualDockedExtent() As Integer
            Get
                Dim result As Integer

                ' Example: content 125, plus 3 when resizable, plus a 25-pixel header when docked
                ' top or bottom gives 153. Left or right docking gives 128.
                result = Me.InternalDockedContentExtent
                If Me.AllowResize Then result += UltraTaskPaneToolbar.SplitterExtent

                Select Case Me.DockedPosition

                    Case UltraWinToolbars.DockedPosition.Top, _
                     UltraWinToolbars.DockedPosition.Bottom
                        result += Me.HeaderToolbarHeight

                End Select

                Return result
            End Get
        End Property

        Private ReadOnly Property CanNavigateToHomeTool() As Boolean
            Get
                Return Not Me._homeTaskPaneTool Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns if there are multiple visible tool instances in the toolbar.
        ''' </summary>
        Private ReadOnly Property HasMultipleVisibleTaskPaneTools() As Boolean
            Get
                ' Counts visible tools in Tools and stops at the second one. Because CanAddType
                ' admits only task pane tools and MDI placeholders, those are what is counted.
                Dim taskPaneToolCount As Integer = 0

                Dim i As Integer
                For i = 0 To Me.Tools.Count - 1
                    If Me.Tools(i).VisibleResolved Then
                        taskPaneToolCount += 1

                        If taskPaneToolCount > 1 Then
                            Return True
                        End If
                    End If
                Next i

                Return False
            End Get
        End Property

        Private ReadOnly Property History() As HistoryList
            Get
                ' Created on first use with a capacity of 16 and no depth limit.
                If Me._history Is Nothing Then
                    Me._history = New HistoryList()
                End If
                Return Me._history
            End Get
        End Property

        Private ReadOnly Property MinimumHeaderToolbarWidth() As Integer
            Get
                ' Outside a resize drag, the width is computed again on each call.
                If Me.cachedMinimumHeaderWidth <> UltraTaskPaneToolbar.CachedValueIsNotSet Then
                    Return Me.cachedMinimumHeaderWidth
                End If

                Return Me.CalculateMinimumHeaderToolbarWidth()
            End Get
        End Property

        Private ReadOnly Property SelectedToolHeaderCaption() As String
            Get
                If Me._selectedTaskPaneTool Is Nothing Then
                    Return Nothing
                End If

                Dim underlyingTaskPaneTool As TaskPaneTool
                ' A task pane tool's HeaderCaption takes precedence. If it is unset, or the
                ' selection is not backed by a TaskPaneTool, the tool's resolved caption is used.
                underlyingTaskPaneTool = TryCast(Me._selectedTaskPaneTool.UnderlyingTool, TaskPaneTool)

                If underlyingTaskPaneTool IsNot Nothing AndAlso underlyingTaskPaneTool.HeaderCaption IsNot Nothing Then
                    Return underlyingTaskPaneTool.HeaderCaption
                Else
                    Return Me._selectedTaskPaneTool.CaptionResolved
                End If
            End Get
        End Property

#End Region ' Private Properites

#Region "Private/Internal Methods"

        Private Sub AddToHistory(ByVal tool As ToolBase)
            ' History is kept only at run time with a manager, so design-time selections leave it
            ' empty.
            If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.IsDesignMode Then
                Return
            End If

            ' A key equal to the current entry is not added again. ProcessNavigationButton relies
            ' on this: it moves the history position first and then selects, so the selection
            ' finds its key already current and the forward entries survive.
            If Not tool Is Nothing AndAlso Me.History.CurrentItem <> tool.Key Then
                Me.History.Add(tool.Key)
            End If
        End Sub

        Private Function CalculateFloatingSizeHelper(ByVal contentSize As Size) As Size
            ' Example: content (150, 350), header area 30, minimum header width 120 and a shown
            ' navigation area of 90 give height 380 and width max(150, 120, 90) = 150.
            contentSize.Height += Me.HeaderAreaHeight
            contentSize.Width = Math.Max(contentSize.Width, Me.MinimumHeaderToolbarWidth)

            If Me.ShowNavigationArea Then
                contentSize.Width = Math.Max(contentSize.Width, Me.NavigationAreaWidth)
            End If

            Return contentSize
        End Function

        ''' <summary>
        ''' It calculates the minimum header toolbar width. This minimum width excludes 
        ''' the spring tool padding (if any that has the Spring=true). Essentially 
        ''' calculates minimum width as if all spring tools had Spring=false.
        ''' </summary>
        Private Function CalculateMinimumHeaderToolbarWidth() As Integer
            Dim minimumWidth As Integer = 0

            ' Sums the visible header tools, using the minimum width for spring tools, plus
            ' spacing and separators between them. Borders, grab handle, padding and 2 extra
            ' pixels for Office2000 are then added.
            Dim toolSpacing As Integer = Me.SettingsResolved.ToolSpacingResolved

            For Each tool As ToolBase In Me.HeaderToolbar.ExtraTools
                If Not tool.IsVisible(False) Then
                    Continue For
                End If

                ' Spacing and separators are added only between tools, not before the first one.
                If minimumWidth > 0 Then
                    minimumWidth += toolSpacing

                    If tool.IsFirstInGroupResolved Then
                        minimumWidth += UltraToolbar.VERTICAL_SEPARATOR_WIDTH
                    End If
                End If

                If tool.SpringResolved Then
                    minimumWidth += tool.MinimumSize.Width
                Else
                    minimumWidth += tool.WidthResolved
                End If

            Next tool

            Dim borderWidths As UIElementBorderWidths = _
             DrawUtility.CalculateBorderWidths _
             (Me.SettingsResolved.BorderStyleDockedResolved, Border3DSide.Left Or Border3DSide.Right)

            ' Example: a spring menu of minimum width 60 and a 16-pixel close button that does not
            ' start a group, with spacing 1, give 77. Adding 1 and borders of 1 each gives 80;
            ' with no grab handle and padding of 2 and 2 the total is 84, or 86 for Office2000.
            minimumWidth += PreContentAreaPaddingY + borderWidths.Left + borderWidths.Right

            If Me.HeaderToolbar.GrabHandleWidth > 0 Then
                minimumWidth += UltraToolbar.GRABHANDLE_PADDING_AFTER + Me.HeaderToolbar.GrabHandleWidth
            End If

            minimumWidth += Me.SettingsResolved.PaddingLeftResolved + Me.SettingsResolved.PaddingRightResolved

            If Me.ToolbarsManager IsNot Nothing AndAlso Me.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
                minimumWidth += 2
            End If

            Return minimumWidth
        End Function

        Private Sub CreateAppearanceHolder(ByRef holder As AppearanceHolder)
            ' ByRef, so the caller's field receives the new holder. Its changes are routed to the
            ' toolbar's sub-object handler.
            If holder Is Nothing Then
                holder = New AppearanceHolder
                AddHandler holder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
        End Sub

        Private Sub DisposeAppearanceHolder(ByRef holder As AppearanceHolder)
            ' Unhooks before resetting, so the reset raises no notification through this toolbar,
            ' then clears the caller's field.
            If holder IsNot Nothing Then
                RemoveHandler holder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                holder.Reset()
                holder = Nothing
            End If
        End Sub

        Private Function FindTaskPaneToolHelper(ByVal toolToIgnore As ToolBase, ByVal preferredToolKey As String, ByVal ignoreMdiPlaceHolders As Boolean) As ToolBase
            ' First pass: the visible tool with the preferred key, skipping toolToIgnore and, when
            ' requested, MDI placeholders. Second pass: the first tool passing the same filters.
            ' Returns Nothing when no tool qualifies, for example after removing the only visible
            ' tool.
            If Not preferredToolKey Is Nothing Then
                For Each tool As ToolBase In Me.Tools

                    If Not tool.VisibleResolved OrElse tool Is toolToIgnore OrElse (ignoreMdiPlaceHolders AndAlso TypeOf tool Is MdiMergePlaceholderTool) Then Continue For

                    If tool.Key = preferredToolKey Then Return tool

                Next tool
            End If

            ' Return the first visible tool.
            '
            For Each tool As ToolBase In Me.Tools

                If Not tool.VisibleResolved OrElse tool Is toolToIgnore Then Continue For
                If ignoreMdiPlaceHolders AndAlso TypeOf tool Is MdiMergePlaceholderTool Then Continue For

                Return tool
            Next tool

            Return Nothing
        End Function

        Private Sub InitializeSerializedToolsFromKey()
            ' Does nothing without a manager, leaving the keys pending until Initialize or
            ' OnAddedToCollection calls again. Home is resolved before the selection, and each
            ' successful assignment clears its own key.
            If Not Me.ToolbarsManager Is Nothing Then
                If Not Me._homeTaskPaneToolKey Is Nothing Then
                    If Me.Tools.Exists(Me._homeTaskPaneToolKey) Then
                        Me.HomeTaskPaneTool = Me.Tools(Me._homeTaskPaneToolKey)
                    End If
                End If

                If Not Me._selectedTaskPaneToolKey Is Nothing Then
                    If Me.Tools.Exists(Me._selectedTaskPaneToolKey) Then
                        Me.SelectedTaskPaneTool = Me.Tools(Me._selectedTaskPaneToolKey)
                    End If
                End If
            End If
        End Sub

        Private Sub OnPagerContentControlEnter(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The flag is set before the manager is told, so WasEnterInvokedForContentControl
            ' already reads True during that call.
            Me._wasEnterInvokedForContentControl = True
            If Not Me.ToolbarsManager Is Nothing Then
                Me.ToolbarsManager.OnTaskPaneContentControlEnter(Me)
            End If
        End Sub

        Private Sub OnPagerContentControlLeave(ByVal sender As Object, ByVal e As System.EventArgs)
            Me._wasEnterInvokedForContentControl = False
            If Not Me.ToolbarsManager Is Nothing Then
                Me.ToolbarsManager.OnTaskPaneContentControlLeave(Me)
            End If
        End Sub

        Private Sub OnPagerContentControlDisposed(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Removes the three handlers added in OnPagerControlCreated, so the disposed control
            ' no longer calls back into this toolbar.
            Me._wasEnterInvokedForContentControl = False

            Dim contentControl As Control = TryCast(sender, Control)

            RemoveHandler contentControl.Enter, AddressOf OnPagerContentControlEnter
            RemoveHandler contentControl.Leave, AddressOf OnPagerContentControlLeave
            RemoveHandler contentControl.Disposed, AddressOf OnPagerContentControlDisposed
        End Sub

        Private Sub OnPagerContentAreaPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
            ' In the designer, draw a string in the content area describing which control
            ' will be displayed there at runtime - for design time purposes only
            '
            Dim mgr As UltraToolbarsManager = Me.ToolbarsManager
            If mgr Is Nothing OrElse Not mgr.IsDesignMode Then
                Return
            End If

            Dim area As UltraToolbarsDockArea = mgr.GetToolbarDockArea(Me)
            If area Is Nothing Then
                Return
            End If

            ' Nothing is drawn until the pager has an active element, whose rectangle bounds the
            ' text.
            Dim info As Infragistics.Win.Pager.PagerInfo = TryCast(sender, Infragistics.Win.Pager.PagerInfo)

            If info Is Nothing OrElse info.ActiveElement Is Nothing Then
                Return
            End If

            Dim str As String
            ' Three messages are possible: no tool selected, a selected tool without a control, or
            ' the name and type of the control to be shown.
            If Me.SelectedTaskPaneTool Is Nothing Then
                str = SR.GetString("TaskPane_SelectedTaskPaneNotSet")
            ElseIf Me.SelectedTaskPaneTool.Control Is Nothing Then
                str = SR.GetString("TaskPane_SelectedTaskPaneControlNotSet")
            Else
                str = SR.GetString("TaskPane_ControlWillDisplayAtRuntime", Me.SelectedTaskPaneTool.Control.Name, Me.SelectedTaskPaneTool.Control.[GetType]().Name)
            End If

            ' Use the ContentAreaAppearance of the pager.
            Dim contentAppearance As New AppearanceData()
            Dim requestedPropsFlags As AppearancePropFlags = AppearancePropFlags.AllRender
            Me.PagerInfo.ResolveContentAreaAppearance(contentAppearance, requestedPropsFlags)

            ' An unset fore color falls back to the system control text color.
            Dim foreColor As Color = contentAppearance.ForeColor
            If foreColor.IsEmpty Then
                foreColor = SystemColors.ControlText
            End If

            ' Pick up the font from the dockArea.
            '
            Dim areaFont As Font = area.Font
            Dim toolbarFont As Font = Nothing
            Dim fb As Brush = Nothing
            Dim format As StringFormat = Nothing

            Try
                ' A font is created from the content appearance with the dock area font as its
                ' base. When none is created, the dock area font is used directly and, because it
                ' is not owned here, it is not disposed.
                toolbarFont = contentAppearance.CreateFont(areaFont)

                If toolbarFont Is Nothing Then
                    toolbarFont = areaFont
                End If

                fb = Utilities.CreateSolidBrush(foreColor)

                format = New StringFormat()
                format.LineAlignment = StringAlignment.Center
                format.Alignment = StringAlignment.Center

                e.Graphics.DrawString(str, toolbarFont, fb, info.ActiveElement.Rect, format)
            Finally
                If fb IsNot Nothing Then
                    fb.Dispose()
                End If

                If toolbarFont IsNot areaFont Then
                    toolbarFont.Dispose()
                End If

                If format IsNot Nothing Then
                    format.Dispose()
                End If
            End Try
        End Sub

        Private Sub OnPagerInitializeControlSize(ByVal sender As Object, ByVal e As PagerControlResizeEventArgs)
            If Me.SelectedTaskPaneTool Is Nothing Then
                Return
            End If

            ' Accepts a TaskPaneTool or a tool backed by one. Any other selection leaves the
            ' pager's proposed size untouched.
            Dim taskPaneTool As TaskPaneTool = TryCast(Me.SelectedTaskPaneTool, TaskPaneTool)

            If taskPaneTool Is Nothing Then
                taskPaneTool = TryCast(Me.SelectedTaskPaneTool.UnderlyingTool, TaskPaneTool)
            End If

            If taskPaneTool Is Nothing Then
                Return
            End If

            ' AutoSizeBothDimensions stretches the control along the pager's orientation to fill
            ' the available size. Example: vertical orientation, available (180, 400) and proposed
            ' (180, 250) become (180, 400).
            If taskPaneTool.ResizeModeResolved = TaskPaneToolResizeMode.AutoSizeBothDimensions Then
                If e.Orientation = Orientation.Vertical Then
                    e.NewControlSize = New Size(e.NewControlSize.Width, e.AvailableSize.Height)
                Else
                    e.NewControlSize = New Size(e.AvailableSize.Width, e.NewControlSize.Height)
                End If
            End If

            ' The TaskPaneToolResize event receives the adjusted size and may replace it. Its
            ' final value is handed back to the pager.
            Dim args As New TaskPaneToolResizeEventArgs _
             (taskPaneTool, e.Control, e.AvailableSize, e.NewControlSize)
            taskPaneTool.ToolbarsManager.FireEvent(ToolbarEventIds.TaskPaneToolResize, args)
            e.NewControlSize = args.NewControlSize
        End Sub

        ''' <summary>
        ''' Hooked and unhooked along with the pager; it takes no action.
        ''' </summary>
        Private Sub OnPagerPositionChanged(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        Private Sub OnPagerScrolling(ByVal sender As Object, ByVal e As CancelEventArgs)
            ' Cancel the scrolling while a toolbar or tool is being dragged or edited
            If Me.ToolbarsManager Is Nothing OrElse _
             Not Me.ToolbarsManager.ToolbarBeingDragged Is Nothing OrElse _
             Not Me.ToolbarsManager.ToolbarWithCapture Is Nothing OrElse _
             Not Me.ToolbarsManager.ToolBeingDragged Is Nothing OrElse _
             Not Me.ToolbarsManager.ToolBeingEdited Is Nothing Then

                ' Scrolling is cancelled when there is no manager, or while any toolbar or tool is
                ' being dragged, captured or edited.
                e.Cancel = True
            End If
        End Sub

        Private Sub OnResolvePagerScrollButtonAppearance(ByRef resolvedAppearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Pickup the inherited style appearance first
            If Not Me.UnderlyingTaskPaneToolbar Is Nothing AndAlso Me.UnderlyingTaskPaneToolbar.HasScrollButtonAppearance Then
                Me.UnderlyingTaskPaneToolbar.ScrollButtonAppearance.MergeData(resolvedAppearance, requestedProps)
            End If

            ' For an original toolbar UnderlyingTaskPaneToolbar is Nothing, so only its own
            ' scroll-button appearance is merged.
            If Me.HasScrollButtonAppearance Then
                Me.ScrollButtonAppearance.MergeData(resolvedAppearance, requestedProps)
            End If
        End Sub

        Private Sub OnResolvePagerHotTrackScrollButtonAppearance(ByRef resolvedAppearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' Pickup the inherited style appearance first
            If Me.UnderlyingTaskPaneToolbar IsNot Nothing AndAlso Me.UnderlyingTaskPaneToolbar.HasHotTrackScrollButtonAppearance Then
                Me.UnderlyingTaskPaneToolbar.HotTrackScrollButtonAppearance.MergeData(resolvedAppearance, requestedProps)
            End If

            If Me.HasHotTrackScrollButtonAppearance Then
                Me.HotTrackScrollButtonAppearance.MergeData(resolvedAppearance, requestedProps)
            End If

        End Sub

        Private Sub SetAppearanceHolder(ByRef holder As AppearanceHolder, ByVal value As AppearanceBase)
            ' The value is reassigned unless the holder already has an appearance that is this
            ' very instance. A new value, or one replacing an empty holder, is assigned, and a
            ' missing holder is created first.
            If holder Is Nothing OrElse _
             Not holder.HasAppearance OrElse _
             Not Object.ReferenceEquals(value, holder.Appearance) Then

                If holder Is Nothing Then
                    Me.CreateAppearanceHolder(holder)
                End If

                holder.Appearance = value
            End If
        End Sub

        Private Shared Function ContainsSelectableControl(ByVal parent As Control) As Boolean
            ' A Nothing, childless, hidden or disabled control gives False. Otherwise children are
            ' searched depth-first, and the first one that can be selected ends the search with
            ' True.
            If parent Is Nothing OrElse Not parent.HasChildren OrElse _
             Not parent.Visible OrElse Not parent.Enabled Then

                Return False
            End If

            Dim childControl As Control
            For Each childControl In parent.Controls
                If childControl.CanSelect Then
                    Return True
                ElseIf childControl.HasChildren AndAlso UltraTaskPaneToolbar.ContainsSelectableControl(childControl) Then
                    Return True
                End If
            Next childControl

            Return False
        End Function

        ''' <summary>
        ''' Used to set TaskPaneTool visible.
        ''' </summary>
        ''' <param name="newTool"></param>
        ''' <param name="allowCancel"></param>
        Private Sub SetSelectedTaskPaneTool(ByVal newTool As ToolBase, ByVal allowCancel As Boolean)
            ' The two-argument form focuses the control only when the toolbar is currently active.
            Me.SetSelectedTaskPaneTool(newTool, allowCancel, Me.IsActive)
        End Sub

        Private Sub SetSelectedTaskPaneTool(ByVal newTool As ToolBase, ByVal allowCancel As Boolean, ByVal activateControl As Boolean)
            ' A tool attached to a parent tool is replaced by that parent before any comparison.
            If Not (newTool Is Nothing) AndAlso Not (newTool.AttachedParentTool Is Nothing) Then
                newTool = newTool.AttachedParentTool
            End If

            ' There is no change when the instance is the same or both tools share a key, so
            ' reselecting an equivalent tool fires no events and leaves the history alone; the
            ' control may still be activated below.
            Dim selectionChange As Boolean = Not newTool Is Me.SelectedTaskPaneTool
            If selectionChange AndAlso Not newTool Is Nothing AndAlso Not Me._selectedTaskPaneTool Is Nothing AndAlso newTool.Key = Me._selectedTaskPaneTool.Key Then
                selectionChange = False
            End If

            If selectionChange Then

                ' Clear the serialization trace variable
                Me._selectedTaskPaneToolKey = Nothing

                ' Same validation as HomeTaskPaneTool: a TaskPaneTool, a tool backed by one, or an
                ' MDI placeholder with no underlying tool. Nothing clears the selection.
                If Not newTool Is Nothing Then
                    If Not TypeOf newTool Is TaskPaneTool AndAlso Not TypeOf newTool.UnderlyingTool Is TaskPaneTool Then
                        If Not TypeOf newTool Is MdiMergePlaceholderTool OrElse Not newTool.UnderlyingTool Is Nothing Then
                            Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_125", "SelectedTaskPaneTool"))
                        End If
                    End If
                End If

                If Not newTool Is Nothing Then
                    Dim index As Integer = Me.Tools.IndexOf(newTool.Key)

                    If index < 0 AndAlso Not Me.ToolbarsManager Is Nothing Then
                        Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_126"))
                    End If

                    ' Swaps in the instance held by this toolbar's Tools under that key. With a
                    ' manager attached, the stored selection is therefore never an instance from
                    ' another collection.
                    If index >= 0 Then newTool = Me.Tools(index)
                End If

                ' Fire off the BeforeTaskPaneToolSelected
                '
                If Not Me.ToolbarsManager Is Nothing Then
                    ' Handlers see the proposed tool and may cancel. The cancel is honoured only
                    ' when allowCancel is True, so removals and MDI merge changes go through
                    ' regardless.
                    Dim beforeEventArgs As BeforeTaskPaneToolSelectedEventArgs = New BeforeTaskPaneToolSelectedEventArgs(newTool, Me)
                    Me.ToolbarsManager.FireEvent(ToolbarEventIds.BeforeTaskPaneToolSelected, beforeEventArgs)

                    If beforeEventArgs.Cancel Then
                        If allowCancel Then Return
                    End If
                End If

                Dim pagerControl As Infragistics.Win.Pager.UltraPagerContentControl = Me.PagerContentControl

                If Not pagerControl Is Nothing Then
                    ' Content layout is suspended while the old control is detached and the new
                    ' one is parented, then resumed with a layout pass.
                    pagerControl.SuspendLayout()
                End If

                If Not Me._selectedTaskPaneTool Is Nothing Then
                    ' The outgoing tool gives up its contained control before the new tool is
                    ' installed.
                    If TypeOf Me._selectedTaskPaneTool Is TaskPaneTool OrElse TypeOf Me._selectedTaskPaneTool.UnderlyingTool Is TaskPaneTool Then
                        Me._selectedTaskPaneTool.SetToolWithContainedControl(False, Me.ToolbarsManager.GetToolbarDockArea(Me))
                    End If
                End If

                Me._selectedTaskPaneTool = newTool

                ' The history, button states and control parenting all read the new selection, so
                ' they must follow the assignment.
                Me.AddToHistory(newTool)

                Me.VerifyNavigateButtonState()
                Me.EnsureSelectedToolControlIsParented()

                If Not pagerControl Is Nothing Then
                    pagerControl.ResumeLayout(True)
                End If
            End If

            ' Reached whether or not the selection changed, unless a cancel was honoured, so
            ' clicking the already selected tool still focuses its control.
            If activateControl Then
                Me.Activate(True)
            End If

            If selectionChange Then

                If Not Me.ToolbarsManager Is Nothing Then
                    ' The after-event and the property notification fire only for a real change,
                    ' once the control is in place.
                    Me.ToolbarsManager.FireEvent(ToolbarEventIds.AfterTaskPaneToolSelected, New TaskPaneToolbarEventArgs(Me))
                End If

                Me.NotifyPropChange(PropertyIds.SelectedTaskPaneTool)

            End If
        End Sub

        Private Sub VerifyNavigateButtonState()
            ' Without a manager nothing is updated. Initialize and OnAddedToCollection call this
            ' again once a manager exists.
            If Me.ToolbarsManager Is Nothing Then Return

            Me.NavigateHomeTool.SharedProps.Enabled = Me.CanNavigateToHomeTool

            Select Case Me.NavigationButtonStyleResolved

                Case UltraWinToolbars.NavigationButtonStyle.Linear
                    ' Linear: back and forward are enabled when the Tools lookups find a previous
                    ' or next tool relative to the selection. With no selection, both are
                    ' disabled.
                    Me.NavigatePreviousTool.SharedProps.Enabled = (Not Me._selectedTaskPaneTool Is Nothing AndAlso Not Me.Tools.GetPreviousTool(Me._selectedTaskPaneTool, True, True, False, False) Is Nothing)
                    Me.NavigateNextTool.SharedProps.Enabled = (Not Me._selectedTaskPaneTool Is Nothing AndAlso Not Me.Tools.GetNextTool(Me._selectedTaskPaneTool, True, True, False, False) Is Nothing)

                Case UltraWinToolbars.NavigationButtonStyle.History
                    ' History: the enabled states follow the position within the history list.
                    Me.NavigateNextTool.SharedProps.Enabled = Me.History.CanMoveForward
                    Me.NavigatePreviousTool.SharedProps.Enabled = Me.History.CanMoveBack

                Case UltraWinToolbars.NavigationButtonStyle.None
                    ' The navigation buttons are not shown for this style
                    Me.NavigateNextTool.SharedProps.Enabled = False
                    Me.NavigatePreviousTool.SharedProps.Enabled = False

            End Select
        End Sub

#End Region ' Private/Internal Methods

#Region "Internal"

        Friend Sub Activate(ByVal honorAutoActivate As Boolean)
            ' There is nothing to do when there is no selection, no control, or focus is already
            ' inside the control.
            If _selectedTaskPaneTool Is Nothing OrElse _selectedTaskPaneTool.Control Is Nothing OrElse _selectedTaskPaneTool.Control.ContainsFocus Then
                Return
            End If

            Dim tpTool As TaskPaneTool = TryCast(If(TypeOf _selectedTaskPaneTool Is TaskPaneTool, _selectedTaskPaneTool, _selectedTaskPaneTool.UnderlyingTool), TaskPaneTool)
            Dim shouldActivate As Boolean
            ' When honorAutoActivate is False, focus is forced. Otherwise the tool's
            ' AutoActivateControl decides, and Default focuses only when the control or one of its
            ' descendants can take focus.
            If Not honorAutoActivate Then
                shouldActivate = True
            ElseIf tpTool.AutoActivateControl = DefaultableBoolean.False Then
                shouldActivate = False
            ElseIf tpTool.AutoActivateControl = DefaultableBoolean.True Then
                shouldActivate = True
            Else
                shouldActivate = _selectedTaskPaneTool.Control.CanSelect OrElse ContainsSelectableControl(_selectedTaskPaneTool.Control)
            End If

            If shouldActivate Then
                _selectedTaskPaneTool.Control.Focus()
            End If
        End Sub

        Friend Overrides Function Clone() As UltraToolbar
            ' Creates a toolbar with the same key and copies the settings through InitializeFrom.
            ' Tool references are resolved later from the copied keys.
            Dim toolbar As UltraToolbar = New UltraTaskPaneToolbar(Me.Key)
            toolbar.InitializeFrom(Me)
            Return toolbar
        End Function

        Friend Function EnforceFloatingSizeMinMax(ByVal currentSize As Size, ByVal newSize As Size) As Size
            ' Subtract the height of top area
            Dim topAreaHeight As Integer = Me.HeaderAreaHeight

            ' Works in content coordinates by removing the header area height from both sizes.
            newSize.Height -= topAreaHeight
            currentSize.Height -= topAreaHeight

            ' A maximum limits growth but does not force shrinking below the current size.
            ' Example: current width 200, max 300 and new 500 give 300; with a current width of
            ' 350, new 500 gives 350.
            If Me._floatingContentSizeMax.Width > 0 Then
                newSize.Width = Math.Min(newSize.Width, Math.Max(currentSize.Width, Me._floatingContentSizeMax.Width))
            End If

            If Me._floatingContentSizeMax.Height > 0 Then
                newSize.Height = Math.Min(newSize.Height, Math.Max(currentSize.Height, Me._floatingContentSizeMax.Height))
            End If

            ' A minimum limits shrinking but does not force growth above the current size.
            ' Example: current 80, min 100 and new 50 give 80.
            If Me._floatingContentSizeMin.Width > 0 Then
                newSize.Width = Math.Max(newSize.Width, Math.Min(currentSize.Width, Me._floatingContentSizeMin.Width))
            End If

            If Me._floatingContentSizeMin.Height > 0 Then
                newSize.Height = Math.Max(newSize.Height, Math.Min(currentSize.Height, Me._floatingContentSizeMin.Height))
            End If

            ' The header toolbar and navigation area widths are hard minimums, applied regardless
            ' of the current size.
            newSize.Width = Math.Max(newSize.Width, MinimumHeaderToolbarWidth)

            If ShowNavigationArea Then
                newSize.Width = Math.Max(newSize.Width, NavigationAreaWidth)
            End If

            ' Clamped at 0, so subtracting a tall header from a small request cannot go negative
            ' before the header height is added back.
            If newSize.Height < 0 Then
                newSize.Height = 0
            End If

            ' Add the height of top area
            newSize.Height += topAreaHeight

            Return newSize
        End Function

        Friend Sub EnsureSelectedToolControlIsParented()
            ' Returns early without a content control or a manager. With no selection, the
            ' previous control is taken out of the pager.
            Dim pagerControl As Infragistics.Win.Pager.UltraPagerContentControl = Me.PagerContentControl

            If pagerControl Is Nothing Then Return
            If Me.ToolbarsManager Is Nothing Then Return

            If Me._selectedTaskPaneTool Is Nothing Then

                If Me._pagerInfo.Control Is Nothing Then Return

                Me.ToolbarsManager.ReparentControl(Me._pagerInfo.Control, Nothing, Nothing)
                Return
            End If

            ' There is nothing to do when the pager already shows the selected tool's control.
            If Me._pagerInfo.Control Is Me._selectedTaskPaneTool.Control Then Return

            ' If the selected tool is itself hosting its control, leave the control where it is.
            '
            If Me._selectedTaskPaneTool.ToolWithContainedControl Is Me._selectedTaskPaneTool Then Return

            ' The old control is removed before the new tool attaches its own through
            ' SetToolWithContainedControl.
            If Not Me._pagerInfo.Control Is Nothing Then
                Me.ToolbarsManager.ReparentControl(Me._pagerInfo.Control, Nothing, Nothing)
            End If

            If TypeOf Me._selectedTaskPaneTool Is TaskPaneTool OrElse TypeOf Me._selectedTaskPaneTool.UnderlyingTool Is TaskPaneTool Then
                Me._selectedTaskPaneTool.SetToolWithContainedControl(True, Me.ToolbarsManager.GetToolbarDockArea(Me))
            End If
        End Sub

        Friend Overrides Sub InitializeFrom(ByVal toolbar As UltraToolbar)
            MyBase.InitializeFrom(toolbar)

            ' A source that is not a task pane toolbar gets only the base copy.
            Dim taskPane As UltraTaskPaneToolbar = TryCast(toolbar, UltraTaskPaneToolbar)

            If taskPane Is Nothing Then Return

            Me._dockedContentExtent = taskPane._dockedContentExtent
            Me._dockedContentExtentMin = taskPane._dockedContentExtentMin
            Me._dockedContentExtentMax = taskPane._dockedContentExtentMax

            Me._floatingContentSize = taskPane._floatingContentSize
            Me._floatingContentSizeMax = taskPane._floatingContentSizeMax
            Me._floatingContentSizeMin = taskPane._floatingContentSizeMin

            ' Keys are read through the public getters, so the source's resolved tools are copied
            ' as keys and the clone resolves them against its own Tools later. Appearances,
            ' history and tool references are not copied here.
            Me._homeTaskPaneToolKey = taskPane.HomeTaskPaneToolKey
            Me._selectedTaskPaneToolKey = taskPane.SelectedTaskPaneToolKey

            Me._navigationButtonStyle = taskPane._navigationButtonStyle
            Me._allowResize = taskPane._allowResize
            Me._allowNavigationViaMenu = taskPane._allowNavigationViaMenu

            Me._showHomeButton = taskPane._showHomeButton

            Me._toolResizeMode = taskPane._toolResizeMode
        End Sub

        Friend Sub InternalSetNavigationMenuSettings(ByVal navigationSettings As MenuSettings)
            ' Set the settings directly. So that the settings object itself doesn't get copied.
            Me.NavigationMenuTool.InternalSetMenuSettings(navigationSettings, False)
        End Sub

        Friend Function IsToolDisplayedInNavigationArea(ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase) As Boolean
            Dim navTool As TaskPaneNavigationTool

            ' An MDI placeholder is judged by its underlying tool.
            If TypeOf tool Is MdiMergePlaceholderTool Then
                navTool = TryCast(tool.UnderlyingTool, TaskPaneNavigationTool)
            Else
                navTool = TryCast(tool, TaskPaneNavigationTool)
            End If

            ' Tools that are not navigation tools report True. Home, back and forward report True
            ' only when they are not placed in the header toolbar.
            If navTool Is Nothing Then Return True

            Select Case navTool.ToolType

                Case TaskPaneNavigationToolType.Home
                    Return Not Me.ShowHomeButtonInToolbar

                Case TaskPaneNavigationToolType.Back, _
                 TaskPaneNavigationToolType.Forward
                    Return Not Me.ShowNextPreviousButtonInToolbar

            End Select

            Return True
        End Function

        Friend Sub OnPagerControlCreated(ByVal contentControl As Infragistics.Win.Pager.UltraPagerContentControl)
            ' Hooks the focus and disposal events, which OnPagerContentControlDisposed removes
            ' again.
            Me.PagerInfo.ContentControl = contentControl

            AddHandler contentControl.Enter, AddressOf OnPagerContentControlEnter
            AddHandler contentControl.Leave, AddressOf OnPagerContentControlLeave
            AddHandler contentControl.Disposed, AddressOf OnPagerContentControlDisposed
        End Sub

        Friend Sub OnTaskPaneToolClick(ByVal tool As ToolBase)
            ' Passes activateControl True, so Activate runs even when the toolbar is not active,
            ' though AutoActivateControl is still honoured. A BeforeTaskPaneToolSelected cancel
            ' stops both.
            Me.SetSelectedTaskPaneTool(tool, True, True)
        End Sub

        Friend Sub ProcessNavigationButton(ByVal toolType As TaskPaneNavigationToolType)

            ' Only an explicitly set Linear style takes the linear path. Default, History and None
            ' all use the history list.
            Dim isLinearStyle As Boolean = Me.NavigationButtonStyle = UltraWinToolbars.NavigationButtonStyle.Linear
            Dim candidate As ToolBase = Nothing

            Select Case toolType

                Case TaskPaneNavigationToolType.Home

                    If Me.CanNavigateToHomeTool Then
                        candidate = Me._homeTaskPaneTool
                    End If

                Case TaskPaneNavigationToolType.Back

                    If isLinearStyle Then
                        If Not Me.SelectedTaskPaneTool Is Nothing Then
                            ' Find the previous visible tool.
                            candidate = Me.Tools.GetPreviousTool(Me.SelectedTaskPaneTool, True, True, False, False)
                        End If
                    ElseIf Me.History.CanMoveBack Then
                        ' The history position moves before selection, so AddToHistory sees the
                        ' key as current and keeps the forward entries. Example: history A, B, C
                        ' at C; Back moves to B and selects it, leaving C for Forward.
                        Me.History.MoveBack()
                        candidate = Me.Tools(Me.History.CurrentItem)
                    End If

                Case TaskPaneNavigationToolType.Forward

                    If isLinearStyle Then
                        If Not Me.SelectedTaskPaneTool Is Nothing Then
                            ' Find the next visible tool.
                            candidate = Me.Tools.GetNextTool(Me.SelectedTaskPaneTool, True, True, False, False)
                        End If
                    ElseIf Me.History.CanMoveForward Then
                        Me.History.MoveForward()
                        candidate = Me.Tools(Me.History.CurrentItem)
                    End If

            End Select

            ' When no candidate exists, the selection is left untouched.
            If Not candidate Is Nothing Then
                Me.SetSelectedTaskPaneTool(candidate, True, True)
            End If
        End Sub

        Friend Sub ReparentPagerControl(ByVal dockArea As UltraToolbarsDockArea, ByVal createIfNull As Boolean)
            ' Does nothing in the designer or without a manager.
            If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.IsDesignMode Then Return

            ' Without a dock area no content control is created, whatever createIfNull says, and
            ' an existing one is left where it is.
            If dockArea Is Nothing Then
                If createIfNull Then
                    createIfNull = False
                End If
            End If

            Dim contentControl As Infragistics.Win.Pager.UltraPagerContentControl = Me.PagerContentControl

            If contentControl Is Nothing Then
                If createIfNull Then
                    contentControl = Me.ToolbarsManager.CreateToolbarPagerControl(Me)
                End If

                If contentControl Is Nothing Then
                    Return
                End If
            End If

            If Not dockArea Is Nothing Then
                ' The content control is moved into the given dock area.
                Me.ToolbarsManager.ReparentControl(contentControl, dockArea, Nothing)
            End If
        End Sub

        Friend Sub ResolveNavigationAreaAppearance(ByRef resolvedAppearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' Pickup the inherited style appearance first
            If Not Me.UnderlyingTaskPaneToolbar Is Nothing AndAlso Me.UnderlyingTaskPaneToolbar.HasNavigationButtonAreaAppearance Then
                Me.UnderlyingTaskPaneToolbar.NavigationButtonAreaAppearance.MergeData(resolvedAppearance, requestedProps)
            End If

            If Me.HasNavigationButtonAreaAppearance Then
                Me.NavigationButtonAreaAppearance.MergeData(resolvedAppearance, requestedProps)
            End If

            ' When neither appearance supplied a needed back color, the MSColors navigation area
            ' color is used and BackColor is removed from the requested flags.
            Dim table As MicrosoftColorTable = If(Me.ToolbarsManager Is Nothing, Nothing, Me.ToolbarsManager.MSColors)
            If Not table Is Nothing AndAlso UltraToolbarsManager.ShouldSetAppearanceProperty(resolvedAppearance, requestedProps, AppearancePropFlags.BackColor) Then
                resolvedAppearance.BackColor = table.TaskPaneNavigationArea

                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If
        End Sub

        Friend Sub ResolveTaskPaneAppearance(ByRef resolvedAppearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' Pickup the inherited style appearance first
            If Not Me.UnderlyingTaskPaneToolbar Is Nothing AndAlso Me.UnderlyingTaskPaneToolbar.HasAppearance Then
                Me.UnderlyingTaskPaneToolbar.Appearance.MergeData(resolvedAppearance, requestedProps)
            End If

            If Me.HasAppearance Then
                Me.Appearance.MergeData(resolvedAppearance, requestedProps)
            End If

            ' The fallbacks below need a manager. Without one, the merged appearances are all the
            ' result contains.
            If Me.ToolbarsManager Is Nothing Then Return

            Dim table As MicrosoftColorTable = Me.ToolbarsManager.MSColors

            ' Back color fallback order: the MSColors task pane content color, then
            ' XPItemColor.MenuDroppedBackColor for OfficeXP, then the system control color. The
            ' BackColor flag is then cleared from the request.
            If UltraToolbarsManager.ShouldSetAppearanceProperty(resolvedAppearance, requestedProps, AppearancePropFlags.BackColor) Then
                If Not table Is Nothing Then
                    resolvedAppearance.BackColor = table.TaskPaneContentArea

                ElseIf Me.ToolbarsManager.Style = ToolbarStyle.OfficeXP Then
                    resolvedAppearance.BackColor = XPItemColor.MenuDroppedBackColor

                Else
                    resolvedAppearance.BackColor = SystemColors.Control

                End If

                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If
        End Sub

#End Region ' Internal

#Region "Protected"

        ''' <summary>
        ''' Hook invoked last by the IDeserializationCallback implementation, after the holders are
        ''' hooked and the menu settings applied. It is empty here.
        ''' </summary>
        Protected Overridable Sub OnDeserialization(ByVal sender As Object)
        End Sub

#End Region ' Protected

#Region "Base Class Overrides"

        Friend Overrides Function CalculateFloatingWindowSize() As Size
            ' A stored floating size wins. Otherwise an empty content size starts from (200, 350),
            ' clamped by any non-zero max and then min, while a set content size is used as is.
            ' The header area and minimum widths are then added. Example: max (150, 0), header
            ' area 30 and minimum header width 120 give (150, 380).
            Dim windowSize As Size = Me.FloatingSize

            If windowSize.IsEmpty Then
                If Me._floatingContentSize.IsEmpty Then
                    windowSize = New Size(UltraTaskPaneToolbar.MaxHorizontalDockedMenuWidth, 350)

                    If Me._floatingContentSizeMax.Width > 0 Then
                        windowSize.Width = Math.Min(windowSize.Width, Me._floatingContentSizeMax.Width)
                    End If

                    If Me._floatingContentSizeMax.Height > 0 Then
                        windowSize.Height = Math.Min(windowSize.Height, Me._floatingContentSizeMax.Height)
                    End If

                    If Me._floatingContentSizeMin.Width > 0 Then
                        windowSize.Width = Math.Max(windowSize.Width, Me._floatingContentSizeMin.Width)
                    End If

                    If Me._floatingContentSizeMin.Height > 0 Then
                        windowSize.Height = Math.Max(windowSize.Height, Me._floatingContentSizeMin.Height)
                    End If
                Else
                    windowSize = Me._floatingContentSize
                End If

                windowSize = Me.CalculateFloatingSizeHelper(windowSize)
            End If

            Return windowSize
        End Function

        Friend Overrides Function GetMinimumFloatingSize() As Size
            ' Example: min (0, 0), header area 30 and minimum header width 120 give (120, 30), and
            ' the 6 and 8 extra pixels give (126, 38). The navigation area width is not part of
            ' this minimum.
            Dim minSize As Size = Me.FloatingContentSizeMin

            minSize.Height += Me.HeaderAreaHeight
            minSize.Width = Math.Max(minSize.Width, Me.MinimumHeaderToolbarWidth)

            minSize.Height += 8
            minSize.Width += 6

            Return minSize
        End Function

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            ' A Boolean streaming context decides whether history is written. Any other context
            ' writes it.
            Dim includeRuntimeProperties As Boolean = True

            If TypeOf context.Context Is Boolean Then
                includeRuntimeProperties = DirectCast(context.Context, Boolean)
            End If

            ' Each property is written only when it differs from its default, so the
            ' deserialization constructor leaves the defaults in place for missing entries.
            If Me.ShouldSerializeAppearance() Then
                Utils.SerializeProperty(info, "Appearance", Me._appearanceHolder)
            End If

            If Me.ShouldSerializeNavigationButtonAreaAppearance() Then
                Utils.SerializeProperty(info, "NavigationButtonAreaAppearance", Me.navigationButtonAreaAppearanceHolder)
            End If

            If Me.ShouldSerializeActiveCaptionAppearance() Then
                Utils.SerializeProperty(info, "ActiveCaptionAppearance", Me.activeCaptionAppearanceHolder)
            End If

            If Me.ShouldSerializeScrollButtonAppearance() Then
                Utils.SerializeProperty(info, "ScrollButtonAppearance", Me.scrollButtonAppearanceHolder)
            End If

            If Me.ShouldSerializeHotTrackScrollButtonAppearance() Then
                Utils.SerializeProperty(info, "HotTrackScrollButtonAppearance", Me.hotTrackScrollButtonAppearanceHolder)
            End If

            If Me.ShouldSerializeAllowResize() Then
                Utils.SerializeProperty(info, "AllowResize", Me._allowResize)
            End If

            If Me.ShouldSerializeAllowNavigationViaMenu() Then
                Utils.SerializeProperty(info, "AllowNavigationViaMenu", Me._allowNavigationViaMenu)
            End If

            If Me.ShouldSerializeDockedContentExtent() Then
                Utils.SerializeProperty(info, "DockedContentExtent", Me._dockedContentExtent)
            End If

            If Me.ShouldSerializeDockedContentExtentMin() Then
                Utils.SerializeProperty(info, "DockedContentExtentMin", Me._dockedContentExtentMin)
            End If

            If Me.ShouldSerializeDockedContentExtentMax() Then
                Utils.SerializeProperty(info, "DockedContentExtentMax", Me._dockedContentExtentMax)
            End If

            If Me.ShouldSerializeFloatingContentSize() Then
                Utils.SerializeProperty(info, "FloatingContentSize", Me._floatingContentSize)
            End If

            If Me.ShouldSerializeFloatingContentSizeMin() Then
                Utils.SerializeProperty(info, "FloatingContentSizeMin", Me._floatingContentSizeMin)
            End If

            If Me.ShouldSerializeFloatingContentSizeMax() Then
                Utils.SerializeProperty(info, "FloatingContentSizeMax", Me._floatingContentSizeMax)
            End If

            ' The home and selected tools are stored by key and resolved again after loading.
            If Me.ShouldSerializeHomeTaskPaneTool() Then
                Utils.SerializeProperty(info, "HomeTaskPaneToolKey", Me.HomeTaskPaneToolKey)
            End If

            If Me.ShouldSerializeSelectedTaskPaneTool() Then
                Utils.SerializeProperty(info, "SelectedTaskPaneToolKey", Me.SelectedTaskPaneToolKey)
            End If

            If Me.ShouldSerializeNavigationButtonStyle() Then
                Utils.SerializeProperty(info, "NavigationButtonStyle", Me.NavigationButtonStyle)
            End If

            If Me.ShouldSerializeNavigationMenuSettings() Then
                Utils.SerializeProperty(info, "NavigationMenuSettings", Me.NavigationMenuSettings)
            End If

            If Me.ShouldSerializeShowHomeButton() Then
                Utils.SerializeProperty(info, "ShowHomeButton", Me.ShowHomeButton)
            End If

            If Me.ShouldSerializeToolResizeMode() Then
                Utils.SerializeProperty(info, "ToolResizeMode", Me.ToolResizeMode)
            End If

            ' While MDI merges are in place, the pre-merge history snapshot is written as
            ' HistoryList. Otherwise the live history is written, if it has entries. The merged
            ' snapshot is written under its own name.
            If includeRuntimeProperties Then
                If Not Me.snapShotMdiMergedHistoryList Is Nothing Then
                    Utils.SerializeProperty(info, "MdiMergedHistoryList", Me.snapShotMdiMergedHistoryList)
                End If

                ' Skip the current history if we are serializing while mdi merges are in place.
                If Not Me.snapShotNonMdiMergeHistoryList Is Nothing Then
                    Utils.SerializeProperty(info, "HistoryList", Me.snapShotNonMdiMergeHistoryList)
                ElseIf Not Me._history Is Nothing AndAlso Me._history.Count > 0 Then
                    Utils.SerializeProperty(info, "HistoryList", Me._history)
                End If
            End If
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public Overrides ReadOnly Property Height() As Integer
            Get
                ' Each docked position and the floating position report the full docked extent,
                ' including header and splitter. Any other value reports 100.
                Select Case Me.DockedPosition
                    Case UltraWinToolbars.DockedPosition.Top, _
                     UltraWinToolbars.DockedPosition.Bottom, _
                     UltraWinToolbars.DockedPosition.Left, _
                     UltraWinToolbars.DockedPosition.Right, _
                     UltraWinToolbars.DockedPosition.Floating
                        Return Me.ActualDockedExtent

                    Case Else
                        Return 100
                End Select
            End Get
        End Property

        Friend Overrides Sub Initialize(ByVal toolbarsCollection As ToolbarsCollection)
            MyBase.Initialize(toolbarsCollection)

            If Me.ToolbarsManager IsNot Nothing Then
                ' Once the toolbar is in a manager, appearance holders are attached to the
                ' manager's shared appearances collection.
                If Me._appearanceHolder IsNot Nothing Then
                    Me._appearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If

                If Me.activeCaptionAppearanceHolder IsNot Nothing Then
                    Me.activeCaptionAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If

                If Me.hotTrackScrollButtonAppearanceHolder IsNot Nothing Then
                    Me.hotTrackScrollButtonAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If

                If Me.scrollButtonAppearanceHolder IsNot Nothing Then
                    Me.scrollButtonAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If

                If Me.navigationButtonAreaAppearanceHolder IsNot Nothing Then
                    Me.navigationButtonAreaAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If
            End If

            ' Keys read during deserialization can be resolved now that tools and a manager exist.
            Me.InitializeSerializedToolsFromKey()
            Me.VerifyNavigateButtonState()
        End Sub

        Friend Overrides Sub InternalSetFloatingSize(ByVal newSize As Size)
            If Me.ToolbarsManager IsNot Nothing Then
                ' Keeps the content size in step with the window by removing the header toolbar
                ' height and clamping at 0. Example: window (200, 400) with a 25-pixel header
                ' gives content (200, 375). Without a manager, only the base size changes.
                Dim contentSize As Size = newSize
                contentSize.Height = Math.Max(0, contentSize.Height - Me.HeaderToolbarHeight)
                Me._floatingContentSize = contentSize
            End If

            MyBase.InternalSetFloatingSize(newSize)
        End Sub

        Friend Overrides Sub InternalSetToolbarSettings(ByVal toolbarSettings As ToolbarSettings)
            MyBase.InternalSetToolbarSettings(toolbarSettings)

            If Me._headerToolbar IsNot Nothing Then
                ' The header toolbar receives the same new settings.
                Me._headerToolbar.InternalSetToolbarSettings(toolbarSettings)
            End If
        End Sub

        Friend Overrides ReadOnly Property MinimumWidth() As Integer
            Get
                ' The wider of the header toolbar minimum and, when shown, the navigation area
                ' width.
                Dim minWidth As Integer = Me.MinimumHeaderToolbarWidth

                If Me.ShowNavigationArea Then
                    minWidth = Math.Max(minWidth, Me.NavigationAreaWidth)
                End If

                Return minWidth
            End Get
        End Property

        Protected Overrides Sub OnAddedToCollection(ByVal collection As KeyedSubObjectsCollectionBase)
            MyBase.OnAddedToCollection(collection)

            ' Only the primary collection triggers key resolution, not other collections the
            ' toolbar is added to.
            If Me.PrimaryCollection Is collection Then
                Me.InitializeSerializedToolsFromKey()
                Me.VerifyNavigateButtonState()
            End If
        End Sub

        Friend Overrides Sub OnAfterMdiMergeChildTools()
            MyBase.OnAfterMdiMergeChildTools()

            ' After merging, the selection returns to the history's current key, placeholders
            ' included, or else to the first visible tool. Home is re-resolved by key in the same
            ' way.
            Me.SetSelectedTaskPaneTool(Me.FindTaskPaneToolHelper(Nothing, Me.History.CurrentItem, False), False)
            Me.HomeTaskPaneTool = Me.FindTaskPaneToolHelper(Nothing, Me.HomeTaskPaneToolKey, False)
            Me.VerifyNavigateButtonState()
        End Sub

        Friend Overrides Sub OnAfterMdiMergeDisconnect()
            MyBase.OnAfterMdiMergeDisconnect()

            Me.VerifyNavigateButtonState()
        End Sub

        Friend Overrides Sub OnBeforeMdiMerge()
            MyBase.OnBeforeMdiMerge()

            ' The first merge clones the history into a snapshot that later merges reuse. The
            ' regular list is set aside, and the snapshot becomes the live history during the
            ' merge.
            If Me.snapShotMdiMergedHistoryList Is Nothing Then
                Me.snapShotMdiMergedHistoryList = TryCast(Me.History.Clone(), HistoryList)
            End If

            Me.snapShotNonMdiMergeHistoryList = Me.History
            Me._history = Me.snapShotMdiMergedHistoryList
        End Sub

        Friend Overrides Sub OnBeforeMdiMergeDisconnect()
            MyBase.OnBeforeMdiMergeDisconnect()

            ' Restores the pre-merge history, then re-selects from it, this time ignoring MDI
            ' placeholders.
            Me._history = Me.snapShotNonMdiMergeHistoryList
            Me.SetSelectedTaskPaneTool(Me.FindTaskPaneToolHelper(Nothing, Me.History.CurrentItem, True), False)
            Me.HomeTaskPaneTool = Me.FindTaskPaneToolHelper(Nothing, Me.HomeTaskPaneToolKey, True)
            Me.VerifyNavigateButtonState()
        End Sub

        Friend Overrides Sub OnBeforeToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase)
            ' The key leaves the history first, collapsing any duplicates that are now adjacent,
            ' so the replacement is chosen from the updated current entry.
            Me.History.Remove(tool.Key, True)

            If tool Is Me.SelectedTaskPaneTool Then
                ' The replacement selection cannot be cancelled. It falls back to the first other
                ' visible tool.
                Dim newSelectedTool As ToolBase = Me.FindTaskPaneToolHelper(tool, Me._history.CurrentItem, False)
                Me.SetSelectedTaskPaneTool(newSelectedTool, False)
            End If

            If tool Is Me.HomeTaskPaneTool Then
                ' Home falls back to the first other visible tool, or to Nothing.
                Dim newHomeTool As ToolBase = Me.FindTaskPaneToolHelper(tool, Nothing, False)
                Me.HomeTaskPaneTool = newHomeTool
            End If

            MyBase.OnBeforeToolRemovedFromCollection(tool, toolsCollection)
        End Sub

        Protected Overrides Sub OnDispose()
            ' Holders are unhooked and reset, then the pager is unhooked and disposed, before the
            ' base disposal runs.
            Me.DisposeAppearanceHolder(Me.activeCaptionAppearanceHolder)
            Me.DisposeAppearanceHolder(Me._appearanceHolder)
            Me.DisposeAppearanceHolder(Me.hotTrackScrollButtonAppearanceHolder)
            Me.DisposeAppearanceHolder(Me.navigationButtonAreaAppearanceHolder)
            Me.DisposeAppearanceHolder(Me.scrollButtonAppearanceHolder)

            If Me._pagerInfo IsNot Nothing Then
                RemoveHandler Me._pagerInfo.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                RemoveHandler Me._pagerInfo.PositionInfoChanged, AddressOf Me.OnPagerPositionChanged
                RemoveHandler Me._pagerInfo.Scrolling, AddressOf Me.OnPagerScrolling
                RemoveHandler Me._pagerInfo.PagerControlResize, AddressOf Me.OnPagerInitializeControlSize
                RemoveHandler Me._pagerInfo.PaintContentArea, AddressOf Me.OnPagerContentAreaPaint
                Me._pagerInfo.Dispose()
                Me._pagerInfo = Nothing
            End If

            MyBase.OnDispose()
        End Sub

        Protected Overrides Sub OnObjectPropChanged(ByVal propChange As PropChangeInfo)
            If TypeOf propChange.PropId Is PropertyIds Then
                Dim propId As PropertyIds = DirectCast(propChange.PropId, PropertyIds)

                ' A docked position change reapplies the 200-pixel menu cap for top and bottom and
                ' removes it for other positions.
                If propId = PropertyIds.DockedPosition Then
                    Select Case Me.DockedPosition
                        Case UltraWinToolbars.DockedPosition.Top, _
                         UltraWinToolbars.DockedPosition.Bottom
                            Me.NavigationMenuTool.SharedProps.MaxWidth = UltraTaskPaneToolbar.MaxHorizontalDockedMenuWidth

                        Case Else
                            Me.NavigationMenuTool.SharedProps.ResetMaxWidth()
                    End Select
                End If
            End If

            MyBase.OnObjectPropChanged(propChange)
        End Sub

        Friend Overrides Sub OnResizeBegin()
            ' Caches the header height and minimum width for the length of the resize. OnResizeEnd
            ' clears both.
            Me.cachedHeaderHeight = Me.HeaderToolbarHeight
            Me.cachedMinimumHeaderWidth = Me.CalculateMinimumHeaderToolbarWidth()

            MyBase.OnResizeBegin()
        End Sub

        Friend Overrides Sub OnResizeEnd()
            Me.cachedMinimumHeaderWidth = UltraTaskPaneToolbar.CachedValueIsNotSet
            Me.cachedHeaderHeight = UltraTaskPaneToolbar.CachedValueIsNotSet

            MyBase.OnResizeEnd()
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' Changes from the internal header parts and from the pager are not passed on as
            ' toolbar changes.
            If propChange.Source Is Me._headerToolbar OrElse propChange.Source Is Me._navigationMenuTool OrElse propChange.Source Is Me._navigationLabelTool Then
                Return
            End If

            If propChange.Source Is Me._pagerInfo Then
                Return
            End If

            ' A root appearance change is reported under the property that owns its holder, and
            ' the search stops at the first match.
            If Me.HasAppearance AndAlso propChange.Source Is Me._appearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.Appearance, propChange)
                Return
            End If

            If Me.HasActiveCaptionAppearance AndAlso propChange.Source Is Me.activeCaptionAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.ActiveCaptionAppearance, propChange)
                Return
            End If

            If Me.HasNavigationButtonAreaAppearance AndAlso propChange.Source Is Me.navigationButtonAreaAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.NavigationButtonAreaAppearance, propChange)
                Return
            End If

            If Me.HasScrollButtonAppearance AndAlso propChange.Source Is Me.scrollButtonAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.ScrollButtonAppearance, propChange)
                Return
            End If

            If Me.HasHotTrackScrollButtonAppearance AndAlso propChange.Source Is Me.hotTrackScrollButtonAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.HotTrackScrollButtonAppearance, propChange)
                Return
            End If

            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

        Friend Overrides Sub OnToolAddedToCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase)
            If Me.ToolbarsManager IsNot Nothing Then
                ' With a manager, the first tool added becomes both the selected and the home tool
                ' when none is set.
                If Me.SelectedTaskPaneTool Is Nothing Then
                    Me.SelectedTaskPaneTool = tool
                End If

                If Me.HomeTaskPaneTool Is Nothing Then
                    Me.HomeTaskPaneTool = tool
                End If
            End If

            MyBase.OnToolAddedToCollection(tool, toolsCollection)
        End Sub

        Friend Overrides Sub OnUnderlyingToolbarPropChanged(ByVal propChangeInfo As PropChangeInfo)
            ' Runs only after the manager is initialized. It mirrors the underlying toolbar's
            ' settings onto this copy; unlisted properties go to the base.
            If Me.ToolbarsManager Is Nothing OrElse Not Me.ToolbarsManager.Initialized Then
                Return
            End If

            If Not TypeOf propChangeInfo.Source Is UltraToolbar Then
                Return
            End If

            Dim sourceToolbar As UltraTaskPaneToolbar = TryCast(propChangeInfo.Source, UltraTaskPaneToolbar)

            Select Case DirectCast(propChangeInfo.PropId, PropertyIds)
                Case PropertyIds.DockedContentExtent
                    If sourceToolbar IsNot Nothing Then
                        Me.DockedContentExtent = sourceToolbar.DockedContentExtent
                    End If

                Case PropertyIds.DockedContentExtentMin
                    If sourceToolbar IsNot Nothing Then
                        Me.DockedContentExtentMin = sourceToolbar.DockedContentExtentMin
                    End If

                Case PropertyIds.DockedContentExtentMax
                    If sourceToolbar IsNot Nothing Then
                        Me.DockedContentExtentMax = sourceToolbar.DockedContentExtentMax
                    End If

                Case PropertyIds.FloatingContentSize
                    If sourceToolbar IsNot Nothing Then
                        Me.FloatingContentSize = sourceToolbar.FloatingContentSize
                    End If

                Case PropertyIds.FloatingContentSizeMin
                    If sourceToolbar IsNot Nothing Then
                        Me.FloatingContentSizeMin = sourceToolbar.FloatingContentSizeMin
                    End If

                Case PropertyIds.FloatingContentSizeMax
                    If sourceToolbar IsNot Nothing Then
                        Me.FloatingContentSizeMax = sourceToolbar.FloatingContentSizeMax
                    End If

                ' The selected tool is copied by instance, and the setter maps it to this
                ' toolbar's instance by key.
                Case PropertyIds.SelectedTaskPaneTool
                    If sourceToolbar IsNot Nothing Then
                        Me.SelectedTaskPaneTool = sourceToolbar.SelectedTaskPaneTool
                    End If

                Case PropertyIds.HomeTaskPaneTool
                    If sourceToolbar IsNot Nothing Then
                        ' Home is copied by key and resolved against this toolbar's own Tools.
                        Me.HomeTaskPaneToolKey = sourceToolbar.HomeTaskPaneToolKey
                    End If

                Case PropertyIds.AllowResize
                    If sourceToolbar IsNot Nothing Then
                        Me.AllowResize = sourceToolbar.AllowResize
                    End If

                Case PropertyIds.NavigationButtonStyle
                    If sourceToolbar IsNot Nothing Then
                        Me.NavigationButtonStyle = sourceToolbar.NavigationButtonStyle
                    End If

                Case PropertyIds.ShowHomeButton
                    If sourceToolbar IsNot Nothing Then
                        Me.ShowHomeButton = sourceToolbar.ShowHomeButton
                    End If

                Case Else
                    MyBase.OnUnderlyingToolbarPropChanged(propChangeInfo)
            End Select
        End Sub

        Public Overrides Sub Reset()
            ' Each reset goes through its property, raising notifications for values that change,
            ' before the base reset runs.
            Me.ResetAppearance()
            Me.ResetNavigationButtonAreaAppearance()
            Me.ResetActiveCaptionAppearance()
            Me.ResetScrollButtonAppearance()
            Me.ResetHotTrackScrollButtonAppearance()
            Me.ResetAllowResize()
            Me.ResetDockedContentExtent()
            Me.ResetDockedContentExtentMin()
            Me.ResetDockedContentExtentMax()
            Me.ResetFloatingContentSize()
            Me.ResetFloatingContentSizeMin()
            Me.ResetFloatingContentSizeMax()
            Me.ResetNavigationButtonStyle()
            Me.ResetNavigationMenuSettings()
            Me.ResetShowHomeButton()
            Me.ResetToolResizeMode()
            Me.ResetAllowNavigationViaMenu()

            MyBase.Reset()
        End Sub

        Friend Overrides ReadOnly Property ShowFloatingWindowCaption() As Boolean
            Get
                Return False
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public Overrides ReadOnly Property Width() As Integer
            Get
                ' Reports 0 in every state.
                Return 0
            End Get
        End Property

        Friend Overrides ReadOnly Property UIElementType() As Type
            Get
                Return GetType(TaskPaneToolbarUIElement)
            End Get
        End Property

#End Region ' Base Class Overrides

#Region "IDeserializationCallback Interface Member"

        Private Sub OnDeserializationBase(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization

            ' Deserialized holders were created without handlers, so they are hooked here once the
            ' object graph is complete.
            If _appearanceHolder IsNot Nothing Then
                AddHandler _appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If activeCaptionAppearanceHolder IsNot Nothing Then
                AddHandler activeCaptionAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If hotTrackScrollButtonAppearanceHolder IsNot Nothing Then
                AddHandler hotTrackScrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If scrollButtonAppearanceHolder IsNot Nothing Then
                AddHandler scrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If navigationButtonAreaAppearanceHolder IsNot Nothing Then
                AddHandler navigationButtonAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Reapplies this toolbar's settings to an existing header toolbar.
            If Me._headerToolbar IsNot Nothing Then
                Me._headerToolbar.InternalSetToolbarSettings(Me.Settings)
            End If

            If Me.serializedMenuSettings IsNot Nothing Then
                ' The serialized menu settings are handed to the navigation menu tool, which is
                ' created if needed, and the temporary reference is dropped.
                Me.NavigationMenuTool.InternalSetMenuSettings(Me.serializedMenuSettings, True)
                Me.serializedMenuSettings = Nothing
            End If

            Me.OnDeserialization(sender)
        End Sub

#End Region ' IDeserializationCallback Interface Member

#Region "IToolsCollectionOwner Implementation"

        Private Function AllowDuplicateKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowDuplicateKeysInCollection
            ' Duplicate keys are allowed in this toolbar's tool collections.
            Return True
        End Function

        Private Function CanAddType(ByVal type As Type, ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CanAddType
            ' Only task pane tools and MDI placeholders, including their subclasses, may be added.
            If GetType(TaskPaneTool).IsAssignableFrom(type) Then
                Return True
            End If
            If GetType(MdiMergePlaceholderTool).IsAssignableFrom(type) Then
                Return True
            End If

            Return False
        End Function

#End Region ' IToolsCollectionOwner Implementation

#Region "Nested Type: HistoryList"

        ''' <summary>
        ''' Ordered list of tool keys with a current position, like browser history. Adding after
        ''' moving back discards the forward entries, an optional MaxDepth caps the length, and
        ''' removal can collapse consecutive duplicates. Position is -1 while the list is empty.
        ''' </summary>
        <Serializable()> _
        Friend Class HistoryList
            Implements System.ICloneable, _
                       System.Runtime.Serialization.ISerializable

            ''' <summary>
            ''' Starts with room for 16 keys.
            ''' </summary>
            Friend Sub New()
                Me.New(16)
            End Sub

            Friend Sub New(ByVal initialCapacity As Integer)
                ' Items is still Nothing here, so the Capacity setter allocates the array.
                Me.Capacity = initialCapacity
            End Sub

            ' Deserialization ctor.
            Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
                ' Missing items get a fresh 16-slot array. Count and position are taken as stored.
                For Each entry As SerializationEntry In info
                    Select Case entry.Name
                        Case "Items"
                            Me.items = DirectCast(Utils.DeserializeProperty(entry, GetType(String()), Me.items), String())
                        Case "MaxDepth"
                            Me._maxDepth = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me._maxDepth), Int32)
                        Case "Count"
                            Me._count = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me._count), Int32)
                        Case "Position"
                            Me.position = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me.position), Int32)
                    End Select
                Next entry

                If Me.items Is Nothing Then
                    Me.items = New String(DefaultCapacity - 1) {}
                End If
            End Sub

#Region "Constants"

            Private Const PositionDefault As Integer = -1
            Private Const CountDefault As Integer = 0
            Private Const MaxDepthDefault As Integer = 0
            Private Const DefaultCapacity As Integer = 16

#End Region ' Constants

#Region "Member Variables"

            Private items() As String
            Private position As Integer = PositionDefault
            Private _count As Integer = CountDefault
            Private _maxDepth As Integer = MaxDepthDefault

#End Region ' Member Variables

#Region "Properites"

            Public ReadOnly Property CanMoveBack() As Boolean
                Get
                    ' Back needs an entry before the current one. An empty list (position -1) and
                    ' the first entry both give False.
                    Return position > 0
                End Get
            End Property

            Public ReadOnly Property CanMoveForward() As Boolean
                Get
                    ' For an empty list, -1 < -1 is False.
                    Return position < _count - 1
                End Get
            End Property

            Public Property Capacity() As Integer
                Get
                    Return items.Length
                End Get
                Set(ByVal Value As Integer)
                    ' The same length is a no-op and a value below Count throws. A positive value
                    ' copies the used entries into a new array; 0 or less allocates 16 slots, so
                    ' TrimToSize on an empty list ends with 16.
                    If Not items Is Nothing AndAlso Value = items.Length Then Return

                    If Value < _count Then
                        Throw New ArgumentOutOfRangeException()
                    End If

                    If Value > 0 Then
                        Dim newItems() As String

                        newItems = New String(Value - 1) {}

                        If _count > 0 Then
                            Array.Copy(items, 0, newItems, 0, _count)
                        End If

                        items = newItems
                    Else
                        items = New String(DefaultCapacity - 1) {}

                    End If
                End Set
            End Property

            Public ReadOnly Property Count() As Integer
                Get
                    Return _count
                End Get
            End Property

            Public ReadOnly Property CurrentItem() As String
                Get
                    ' Nothing while the list is empty.
                    If position >= 0 Then
                        Return items(position)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            Public Property MaxDepth() As Integer
                Get
                    Return _maxDepth
                End Get
                Set(ByVal Value As Integer)
                    ' 0 means unlimited. A new limit trims the list immediately.
                    If Value < 0 Then
                        Throw New ArgumentOutOfRangeException()
                    End If

                    _maxDepth = Value

                    Me.EnforceMaxDepth()
                End Set
            End Property

#End Region ' Properites

#Region "Methods"

            Public Function Add(ByVal item As String) As Integer
                ' At the end of a full array the list grows. After moving back, entries after the
                ' current one are cleared and dropped; otherwise the key is appended. Example: A,
                ' B, C at B; adding D gives A, B, D at D.
                If position = _count - 1 AndAlso _count = items.Length Then
                    Me.EnsureCapacity(_count + 1)
                ElseIf position < _count - 1 Then
                    Array.Clear(items, position + 1, _count - 1 - position)
                    _count = position + 1
                End If

                position += 1
                _count = position + 1
                items(position) = item

                ' A list longer than MaxDepth is trimmed right after the add.
                Me.EnforceMaxDepth()

                Return position
            End Function

            Public Sub Clear()
                ' Clears the used slots and returns to position -1. Capacity is unchanged.
                Array.Clear(items, 0, _count)
                _count = 0
                position = PositionDefault
            End Sub

            Public Function Clone() As Object Implements ICloneable.Clone
                Dim clonedList As New UltraTaskPaneToolbar.HistoryList()
                ' A new array holds the same keys, so adding to one list leaves the other
                ' unchanged.
                clonedList.items = DirectCast(Me.items.Clone(), String())
                clonedList._count = Me._count
                clonedList._maxDepth = Me._maxDepth
                clonedList.position = Me.position

                Return clonedList
            End Function

            Public Sub MoveBack()
                ' Stays at the first entry, or at -1 when empty.
                If position > 0 Then position -= 1
            End Sub

            Public Sub MoveForward()
                If position < _count - 1 Then position += 1
            End Sub

            Public Sub TrimToSize()
                Me.Capacity = _count
            End Sub

            Public Sub Remove(ByVal text As String, ByVal removeDuplicateConsecutiveItems As Boolean)
                ' Compacts in place: kept entries slide down to keptCount, while entries matching
                ' the text, or when requested equal to the last kept entry, are dropped.
                If _count = 0 Then Return

                Dim keptCount As Integer = 0
                For i As Integer = 0 To _count - 1 Step 1
                    Dim result As Boolean = String.Equals(items(i), text)
                    If Not result Then
                        If removeDuplicateConsecutiveItems AndAlso keptCount > 0 Then
                            result = String.Equals(items(keptCount - 1), items(i))
                        End If
                    End If
                    If result Then
                        items(i) = Nothing
                        ' When the current entry is dropped, the position moves to the slot of the
                        ' next kept entry. Example: A, B, A, A, C at index 3, removing B: the
                        ' repeated A's collapse, giving A, C at position 1 (C).
                        If position = i Then
                            position = keptCount
                        End If
                    Else
                        If i <> keptCount Then
                            items(keptCount) = items(i)
                        End If
                        If position = i Then
                            position = keptCount
                        End If
                        keptCount += 1
                    End If
                Next
                _count = keptCount
                ' If the tail was removed, the position falls back to the last kept entry. An
                ' emptied list ends at -1.
                If position > _count - 1 Then
                    position = _count - 1
                End If
            End Sub

            Private Sub EnforceMaxDepth()
                ' Keeps a window of MaxDepth entries that contains the current one. Example: A to
                ' E, max 3, position 4: the window starts at 2, giving C, D, E at 2. At position 1
                ' it starts at 1, giving B, C, D at 0.
                If _maxDepth = 0 OrElse Me._maxDepth >= Me._count Then Return

                Dim sizeReduction As Integer = Me._count - Me._maxDepth
                Dim index As Integer = Math.Min(Me.position, sizeReduction)

                Dim newItems() As String = New String(Me._maxDepth - 1) {}

                Array.Copy(items, index, newItems, 0, Math.Min(Me._maxDepth, Me._count - index))

                Me.position -= index
                Me.items = newItems
                Me._count = Me._maxDepth
            End Sub

            Private Sub EnsureCapacity(ByVal min As Integer)
                ' Doubles the capacity, or starts at 16 from an empty array, and raises it to min
                ' if still short. Example: 16 full and min 17 give 32.
                If Me.items.Length >= min Then Return

                ' The capacity must not start at 0
                Dim newCapacity As Integer = If(Me.items.Length = 0, DefaultCapacity, Me.items.Length * 2)

                If newCapacity < min Then newCapacity = min

                Me.Capacity = newCapacity
            End Sub

#End Region ' Methods

#Region "ISerializable Interface"

            Private Sub GetObjectDataI(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements ISerializable.GetObjectData
                ' The whole array is written, unused slots included. Defaults are skipped, so the
                ' deserialization constructor's defaults apply.
                If Me.items.Length > 0 Then
                    Utils.SerializeProperty(info, "Items", Me.items)
                End If

                If Me._maxDepth <> MaxDepthDefault Then
                    Utils.SerializeProperty(info, "MaxDepth", Me._maxDepth)
                End If

                If Me._count <> CountDefault Then
                    Utils.SerializeProperty(info, "Count", Me._count)
                End If

                If Me.position <> PositionDefault Then
                    Utils.SerializeProperty(info, "Position", Me.position)
                End If

            End Sub

#End Region ' ISerializable Interface

        End Class

#End Region ' Nested Type: HistoryList

#Region "TaskPaneToolPropertyUITypeEditor"

        ''' <summary>
        ''' UITypeEditor for properties that have a TaskPaneTool as a value.
        ''' </summary>
        Public NotInheritable Class TaskPaneToolPropertyUITypeEditor
            Inherits UITypeEditorListBase

            Protected Overrides Function GetListItems(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object, ByRef currentEntry As Object) As Object()
                ' Returns no items without a task pane toolbar context. Otherwise it lists every
                ' visible tool in Tools.
                Dim taskPaneToolbar As UltraTaskPaneToolbar = If(context Is Nothing, Nothing, TryCast(context.Instance, UltraTaskPaneToolbar))

                If taskPaneToolbar Is Nothing Then Return New Object() {}

                Dim list As New ArrayList()

                For Each tool As ToolBase In taskPaneToolbar.Tools

                    If tool.VisibleResolved Then

                        list.Add(tool)

                        ' The entry matching SelectedTaskPaneTool is marked as current, whichever
                        ' property is being edited.
                        If tool Is taskPaneToolbar.SelectedTaskPaneTool Then
                            currentEntry = tool
                        End If

                    End If
                Next tool

                Return CType(list.ToArray(GetType(Object)), Object())
            End Function

            Protected Overrides Function ValidateEditItem(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object, ByVal selectedEntry As Object) As Object
                ' The chosen entry is returned unchanged.
                Return selectedEntry
            End Function

        End Class

#End Region ' TaskPaneToolPropertyUITypeEditor

#Region "TaskPaneToolPropertyTypeConverter"

        ''' <summary>
        ''' TaskPaneToolPropertyTypeConverter used when displaying a property that has a TaskPaneTool as a value.
        ''' </summary>
        Public NotInheritable Class TaskPaneToolPropertyTypeConverter
            Inherits TypeConverter
        End Class

#End Region ' TaskPaneToolPropertyTypeConverter

#Region "TaskPaneToolbarConverter"

        ''' <summary>
        ''' TypeConverter for UltraTaskPaneToolbar type
        ''' </summary>
        Public Class TaskPaneToolbarConverter
            Inherits UltraToolbar.ToolbarConverter

            Private Function FilterOutProperty(ByVal pd As PropertyDescriptor) As Boolean
                ' Properties are matched by display name. Only IsMainMenuBar is filtered out.
                Select Case pd.DisplayName
                    Case "IsMainMenuBar"
                        Return True
                End Select

                Return False
            End Function

            Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
                Dim pdc As PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)

                ' The first pass counts the kept properties to size the array, and the second
                ' fills it in the original order.
                Dim visibleCount As Integer = 0
                Dim i As Integer
                For i = 0 To pdc.Count - 1
                    If Me.FilterOutProperty(pdc(i)) Then
                        Continue For
                    Else
                        visibleCount += 1
                    End If
                Next i

                Dim visible(visibleCount - 1) As PropertyDescriptor

                Dim n As Integer = 0
                Dim j As Integer
                For j = 0 To pdc.Count - 1
                    If Me.FilterOutProperty(pdc(j)) Then
                        Continue For
                    Else
                        visible(n) = pdc(j)
                        n += 1
                    End If
                Next j

                Return New PropertyDescriptorCollection(visible)
            End Function
        End Class

#End Region ' TaskPaneToolbarConverter

    End Class ' UltraTaskPaneToolbar
End Namespace
