' Implements a component that manages dockable panes, unpinned tab areas, splitter bars, drag
' feedback and caption buttons for a host container control, holding all of its settings and
' runtime bookkeeping as instance fields. Construction runs a license check and can register the
' manager with an IContainer; a separate constructor rebuilds the settings from a
' SerializationInfo, entry by entry. Each shown property follows the same pattern: compare with
' the stored value, validate or clamp, store, refresh any affected visuals, and only then call
' NotifyPropChange with the matching PropertyIds member. The Appearances collection is created on
' first read and stays hooked to SubObjectPropChangeHandler for as long as it is the assigned
' collection.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Collections.Specialized
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win


#End Region 'Imports

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' Component manager responsible for windowing and docking behavior.
    ''' </summary>
    <ToolboxItemFilter("System.Windows.Forms", ToolboxItemFilterType.Allow)> _
    <PropertyTab(GetType(Infragistics.Win.UltraWinDock.Design.ControlPanePropertyTab), PropertyTabScope.Document)> _
    <DefaultEvent("BeforeDockChange")> _
    <DefaultProperty("DockAreas")> _
    <Designer(GetType(Infragistics.Win.UltraWinDock.Design.UltraDockManagerDesigner), GetType(IDesigner))> _
    <DesignerSerializer(GetType(Infragistics.Win.UltraWinDock.Design.DockManagerSerializer), GetType(CodeDomSerializer))> _
    <LocalizedUltraPropertyPage("DockablePanesPropertyPageTabCaption", GetType(Infragistics.Win.UltraWinDock.Design.DockablePanesPropertyPage))> _
    <Serializable()> _
    <ToolboxBitmap(GetType(UltraDockManager))> _
    Partial Public Class UltraDockManager
        Inherits UltraComponentControlManagerBase
        Implements IUltraLicensedComponent
        Implements ISupportInitialize
        Implements ISerializable
        Implements IDeserializationCallback
        Implements IImageListProvider


#Region " Class Level Members"

        ''' <summary>
        ''' Default values for the public properties; most match the field initializers further
        ''' down, for example SplitterBarWidthDefault of 5 and _splitterBarWidth = 5, and
        ''' DragWindowOpacityDefault of 0.5 and _dragWindowOpacity = 0.5, so a newly constructed
        ''' manager starts at these defaults.
        ''' </summary>
        Const AnimationSpeedDefault As AnimationSpeed = UltraWinDock.AnimationSpeed.StandardSpeed
        Const AnimationEnabledDefault As Boolean = True
        Const BorderStyleUnpinnedTabAreaDefault As UIElementBorderStyle = UIElementBorderStyle.None
        Const BorderStyleSplitterBarsDefault As UIElementBorderStyle = UIElementBorderStyle.None
        ''' <summary>
        ''' Shared ReadOnly, so it can only be assigned during type initialization; _dragWindowColor
        ''' copies it when each instance is created, after the shared fields are set.
        ''' </summary>
        Private Shared ReadOnly DragWindowColorDefault As Color
        Const DragWindowOpacityDefault As Double = 0.5
        Const DragWindowStyleDefault As DragWindowStyle = UltraWinDock.DragWindowStyle.Outline
        ''' <summary>
        ''' These shared sizes are ReadOnly; _imageSizeCaption and _imageSizeTab both start from
        ''' DefaultImageSize.
        ''' </summary>
        Private Shared ReadOnly DefaultImageSize As Size
        Private Shared ReadOnly MinimumImageSize As Size
        Private Shared ReadOnly DefaultResolvedImageSize As Size
        Const ScaleImagesDefault As ScaleImage = ScaleImage.OnlyWhenNeeded
        Const ShowFloatingWindowsDefault As Boolean = True
        Const ShowPinButtonDefault As Boolean = True
        Const ShowCloseButtonDefault As Boolean = True
        Const ShowMaximizeButtonDefault As Boolean = False
        Const ShowMinimizeButtonDefault As Boolean = False
        Const ShowToolTipsDefault As Boolean = True
        Const SplitterBarWidthDefault As Integer = 5
        Const UseDefaultContextMenusDefault As Boolean = True
        Const HotTrackingDefault As Boolean = True
        Const CaptionButtonAlignmentDefault As CaptionButtonAlignment = UltraWinDock.CaptionButtonAlignment.Far
        Const ShowDisabledButtonsDefault As Boolean = True
        Const WindowStyleDefault As WindowStyle = UltraWinDock.WindowStyle.VSNet
        Const AllowDropDefault As Boolean = True
        Const CompressUnpinnedTabsDefault As Boolean = True
        Const UnpinnedTabHoverActionDefault As UnpinnedTabHoverAction = UltraWinDock.UnpinnedTabHoverAction.Flyout

        Private Shared ReadOnly _areLayeredWindowsSupported As Boolean

        Private Shared ReadOnly isXP As Boolean

        Const LayoutStyleDefault As DockAreaLayoutStyle = DockAreaLayoutStyle.Standard
        ''' <summary>
        ''' _isSerializing is a plain flag, and serializedUnpinnedInfo is filled only by the
        ''' serialization constructor, with one slot per unpinned tab area side.
        ''' </summary>
        Private _isSerializing As Boolean
        ''' <summary>
        ''' Stays Nothing unless at least one UnpinnedTabInfo entry was deserialized; when created
        ''' it has four slots, indexed by the integer value of each info's TabAreaSide.
        ''' </summary>
        Private serializedUnpinnedInfo As UnpinnedTabAreaInfo()

        '******************************************
        '  The below members are declared internal
        '
        Friend Shared ReadOnly DefaultImageSizeCaption As Size

        '
        '
        '******************************************

        ' Events.
        '
        Private Shared ReadOnly EventAfterDockChange As Object
        ''' <summary>
        ''' One shared key object per event; being ReadOnly, each key can only be set during type
        ''' initialization and keeps the same identity for the life of the type.
        ''' </summary>
        Private Shared ReadOnly EventAfterPaneButtonClick As Object
        Private Shared ReadOnly EventAfterSplitterDrag As Object
        Private Shared ReadOnly EventBeforeDockChange As Object
        Private Shared ReadOnly EventBeforeDockChangeStart As Object
        Private Shared ReadOnly EventBeforePaneButtonClick As Object
        Private Shared ReadOnly EventBeforeSplitterDrag As Object
        Private Shared ReadOnly EventDoubleClickSplitterBar As Object
        Private Shared ReadOnly EventInitializePane As Object
        Private Shared ReadOnly EventPaneActivate As Object
        Private Shared ReadOnly EventPaneDeactivate As Object
        Private Shared ReadOnly EventBeforeToggleDockState As Object
        Private Shared ReadOnly EventAfterToggleDockState As Object
        Private Shared ReadOnly EventBeforeShowFlyout As Object
        Private Shared ReadOnly EventAfterHideFlyout As Object

        Private inheritedPaneIds As ArrayList
        Private _eventManager As DockEventManager = Nothing
        Private _hostControl As System.Windows.Forms.ContainerControl = Nothing
        Private _appearances As AppearancesCollection = Nothing
        Private _activePane As DockableControlPane = Nothing
        ''' <summary>
        ''' Milliseconds; the AutoHideDelay setter clamps negative values to 0 before storing them
        ''' here.
        ''' </summary>
        Private _autoHideDelay As Integer = 500
        Private _borderStyleUnpinnedTabArea As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _borderStyleSplitterBars As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _controlPanes As DockableControlPanesCollection = Nothing
        Private _defaultPaneSettings As PaneSettings = Nothing
        Private _defaultGroupSettings As GroupSettings = Nothing
        Private _dragWindowStyle As DragWindowStyle = UltraWinDock.DragWindowStyle.Outline
        Private _imageList As System.Windows.Forms.ImageList = Nothing
        ''' <summary>
        ''' Both image sizes begin as the shared DefaultImageSize, so they depend on that field
        ''' having been set before any instance is created.
        ''' </summary>
        Private _imageSizeCaption As Size = DefaultImageSize
        Private _imageSizeTab As Size = DefaultImageSize
        Private _dockAreas As DockAreasCollection = Nothing
        Private _scaleImages As ScaleImage = ScaleImage.OnlyWhenNeeded
        Private _showFloatingWindows As Boolean = True
        Private _showPinButton As Boolean = True
        Private _showMenuButton As DefaultableBoolean = DefaultableBoolean.Default
        Private _showCloseButton As Boolean = True
        Private _showMaximizeButton As Boolean = False
        Private _showMinimizeButton As Boolean = False
        Private _showToolTips As Boolean = True
        Private splitterBarAppearanceHolder As AppearanceHolder = Nothing
        Private _splitterBarWidth As Integer = 5
        Private unpinnedTabAreaAppearanceHolder As AppearanceHolder = Nothing
        Private _useDefaultContextMenus As Boolean = True
        Private _showUnpinnedTabAreas As DefaultableBoolean = DefaultableBoolean.Default
        Private _captionButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private _hotTracking As Boolean = True
        Private _dragWindowOpacity As Double = 0.5
        Private _dragWindowColor As Color = DragWindowColorDefault
        Private hotTrackingPane As DockablePaneBase = Nothing
        Private hotTrackingArea As HotTrackPaneArea = HotTrackPaneArea.None
        Private _captionButtonAlignment As CaptionButtonAlignment = UltraWinDock.CaptionButtonAlignment.Far
        Private _showDisabledButtons As Boolean = True
        ''' <summary>
        ''' A counter rather than a flag, so that nested suspend and resume calls can be balanced.
        ''' </summary>
        Private layoutSuspendCount As Integer = 0
        Private _animationSpeed As AnimationSpeed = UltraWinDock.AnimationSpeed.StandardSpeed
        Private _animationEnabled As Boolean = True
        Private _windowStyle As WindowStyle = UltraWinDock.WindowStyle.VSNet
        Private _captionStyle As CaptionStyle = UltraWinDock.CaptionStyle.Default
        Private _imageTransparentColor As Color = Color.Transparent
        Private _allowDrop As Boolean = True
        Private _compressUnpinnedTabs As Boolean = True
        Private _unpinnedTabStyle As Infragistics.Win.UltraWinTabs.TabStyle = Infragistics.Win.UltraWinTabs.TabStyle.Default
        Private _unpinnedTabHoverAction As UnpinnedTabHoverAction = UltraWinDock.UnpinnedTabHoverAction.Flyout
        Private _layoutStyle As DockAreaLayoutStyle = DockAreaLayoutStyle.Standard
        ''' <summary>
        ''' Four tab area slots, indices 0 through 3, matching the four-slot serializedUnpinnedInfo
        ''' array built during deserialization.
        ''' </summary>
        Private tabAreas As UnpinnedTabArea() = New UnpinnedTabArea(3) {}
        ''' <summary>
        ''' The ArrayList fields below start as Nothing, so code that reads them has to allow for an
        ''' empty, unallocated state.
        ''' </summary>
        Private uninitializedTabAreas As ArrayList = Nothing
        Private _autoHideControl As AutoHideControl = Nothing
        Private _windowDockingAreas As ArrayList = Nothing
        Private _dockableWindows As ArrayList = Nothing
        Private _floatingWindows As ArrayList = Nothing
        Private _mdiChildForms As ArrayList = Nothing
        Private _unusedDockableWindows As ArrayList = Nothing
        Private _unusedWindowDockingAreas As ArrayList = Nothing
        Private _unusedFloatingWindows As ArrayList = Nothing
        Private paneButtonImages As Image() = Nothing
        Private paneButtonImageStreams As System.IO.Stream() = Nothing
        Private container As IContainer = Nothing
        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing
        Private initializing As Boolean = False
        ''' <summary>
        ''' -2147483647 is Integer.MinValue + 1, while _lastCheckedPanesCollectionVersion starts at
        ''' Integer.MinValue, so the two version counters differ by one from the start and the first
        ''' comparison between them finds them unequal.
        ''' </summary>
        Private _panesCollectionVersion As Integer = -2147483647
        Private _lastCheckedPanesCollectionVersion As Integer = Integer.MinValue
        ''' <summary>
        ''' HybridDictionary keeps a small set of entries as a list and switches to a hashtable as
        ''' it grows.
        ''' </summary>
        Private panesCollection As HybridDictionary = Nothing
        Private _isDisposing As Boolean = False
        Private tooltip As ToolTip = Nothing
        Private _formDeactivateHandler As EventHandler = Nothing
        Private _formActivateHandler As EventHandler = Nothing
        Private _formLoadHandler As EventHandler = Nothing
        Private _dragManager As DragManager = Nothing
        Private isHostFormActive As Boolean = False
        Private hookedHostControlForm As System.Windows.Forms.Form = Nothing
        Private contextMenuManager As Infragistics.Win.IGControls.IGContextMenu = Nothing
        Private _menuItemClickHandler As EventHandler = Nothing
        Private _initializingComponent As Boolean = False
        Private _lastEnteredElement As UIElement = Nothing
        Private hideFloatingWindows As Boolean = False
        Private dragOverElement As UIElement = Nothing
        Private _isLoadingFromStream As Boolean = False
        Private isUnpinning As Boolean = False
        Private isPinning As Boolean = False
        Private hostControlLayoutCount As Integer = 0
        Private delayedOverlayInvalidation As IAsyncResult = Nothing
        Private groupBeingUnpinned As DockableGroupPane = Nothing
        Private unpinnedPaneToDisplay As DockableControlPane = Nothing
        Private groupBeingPinned As DockableGroupPane = Nothing
        Private pinnedPaneToDisplay As DockableControlPane = Nothing
        Private isRemovingUnreferencedDockAreas As Boolean = False
        Private isResuming As Boolean = False
        Private _elementFromPoint As UIElement = Nothing
        Private _isUnhooking As Boolean = False
        Private isCheckingActivePane As Boolean = False
        Private _parentManager As ControlParentManager = Nothing
        Private hookedHostFormParent As System.Windows.Forms.Form = Nothing
        Private initializingCollections As Boolean = False
        Private loadingBaseClassSettings As Boolean = False
        Private msDockManager As System.IO.MemoryStream = Nothing
        Private checkDragDropInvoke As IAsyncResult = Nothing

#End Region ' Class Level Members 

#Region " UltraDockManager Constructors"

        ''' <summary>
        ''' Runs license validation through LicenseManager; TryCast leaves the license field Nothing
        ''' if the returned license is not an UltraLicense, and any exception other than the one
        ''' caught below propagates to the caller.
        ''' </summary>
        Public Sub New()
            Try
                ' LicenseManager.Validate throws a LicenseException when no valid license can be
                ' granted, so only the FileNotFoundException case is absorbed here.
                Me.license = TryCast(LicenseManager.Validate(GetType(UltraDockManager), Me), UltraLicense)
            Catch ok As System.IO.FileNotFoundException
                ' we have to catch this error because the Framework throws it 
                ' if you ship a product without licensing your control and then
                ' use it in VS.
            End Try

        End Sub

        ''' <summary>
        ''' Chains to New() first so the license check always runs before the manager is added to
        ''' the container.
        ''' </summary>
        Public Sub New(ByVal container As IContainer)
            Me.New()
            Me.container = container

            ' A Nothing container is allowed and simply leaves the component unregistered; a
            ' non-Nothing container receives the manager through IContainer.Add.
            If Me.container IsNot Nothing Then
                Me.container.Add(Me)
            End If
        End Sub

        ' Serialization constructor
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' This constructor does not chain to New(), but field initializers still run, so any
            ' setting absent from info keeps its declared default. Each SerializationEntry is
            ' matched by name, and Utils.DeserializeProperty receives the current value as a
            ' fallback, which lets an entry that cannot be converted leave the setting unchanged.
            For Each entry As SerializationEntry In info

                ' Every recognized name ends with Continue For, which skips the UnpinnedTabInfo
                ' prefix test below; an unrecognized name falls through to that test, and anything
                ' matching neither is ignored.
                Select Case entry.Name

                    Case "Appearances"
                        ' Assigns the backing field directly, so unlike the Appearances setter
                        ' this attaches no SubObjectPropChanged handler and sends no
                        ' NotifyPropChange call.
                        Me._appearances = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearancesCollection), Me._appearances), AppearancesCollection)
                        Continue For
                    Case "AutoHideDelay"
                        Me._autoHideDelay = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._autoHideDelay), Integer)
                        Continue For
                    Case "BorderStyleSplitterBars"
                        Me.borderStyleSplitterBars = DirectCast(Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me.borderStyleSplitterBars), UIElementBorderStyle)
                        Continue For
                    Case "BorderStyleUnpinnedTabArea"
                        Me._borderStyleUnpinnedTabArea = DirectCast(Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me._borderStyleUnpinnedTabArea), UIElementBorderStyle)
                        Continue For
                    Case "ControlPanes"
                        Me._controlPanes = DirectCast(Utils.DeserializeProperty(entry, GetType(DockableControlPanesCollection), Me._controlPanes), DockableControlPanesCollection)
                        Continue For
                    Case "DefaultGroupSettings"
                        Me._defaultGroupSettings = DirectCast(Utils.DeserializeProperty(entry, GetType(GroupSettings), Me._defaultGroupSettings), GroupSettings)
                        Continue For
                    Case "DefaultPaneSettings"
                        Me._defaultPaneSettings = DirectCast(Utils.DeserializeProperty(entry, GetType(PaneSettings), Me._defaultPaneSettings), PaneSettings)
                        Continue For
                    Case "DragWindowStyle"
                        Me.dragWindowStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(DragWindowStyle), Me.dragWindowStyle), DragWindowStyle)
                        Continue For
                    Case "Cursor"
                        Me.Cursor = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Windows.Forms.Cursor), Me.Cursor), System.Windows.Forms.Cursor)
                        Continue For
                    Case "DockAreas"
                        Me._dockAreas = DirectCast(Utils.DeserializeProperty(entry, GetType(DockAreasCollection), Me._dockAreas), DockAreasCollection)
                        Continue For
                    Case "ImageSizeCaption"
                        Me.imageSizeCaption = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Drawing.Size), Me.imageSizeCaption), Size)
                        Continue For
                    Case "ImageSizeTab"
                        Me.imageSizeTab = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Drawing.Size), Me.imageSizeTab), Size)
                        Continue For
                    Case "ScaleImages"
                        Me.scaleImages = DirectCast(Utils.DeserializeProperty(entry, GetType(ScaleImage), Me.scaleImages), ScaleImage)
                        Continue For
                    Case "ShowCloseButton"
                        Me.showCloseButton = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.showCloseButton), Boolean)
                        Continue For
                    Case "ShowFloatingWindows"
                        Me.showFloatingWindows = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.showFloatingWindows), Boolean)
                        Continue For
                    Case "ShowMaximizeButton"
                        Me.showMaximizeButton = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.showMaximizeButton), Boolean)
                        Continue For
                    Case "ShowMinimizeButton"
                        Me.showMinimizeButton = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.showMinimizeButton), Boolean)
                        Continue For
                    Case "ShowPinButton"
                        Me.showPinButton = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.showPinButton), Boolean)
                        Continue For
                    Case "ShowToolTips"
                        Me.showToolTips = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.showToolTips), Boolean)
                        Continue For
                    Case "SplitterBarAppearance"
                        Me.splitterBarAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.splitterBarAppearanceHolder), AppearanceHolder)
                        Continue For
                    Case "UnpinnedTabAreaAppearance"
                        Me.unpinnedTabAreaAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.unpinnedTabAreaAppearanceHolder), AppearanceHolder)
                        Continue For
                    Case "SplitterBarWidth"
                        Me.splitterBarWidth = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.splitterBarWidth), Integer)
                        Continue For
                    Case "UseDefaultContextMenus"
                        Me.useDefaultContextMenus = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.useDefaultContextMenus), Boolean)
                        Continue For
                    Case "ShowUnpinnedTabAreas"
                        Me.showUnpinnedTabAreas = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.showUnpinnedTabAreas), DefaultableBoolean)
                        Continue For
                    Case "CaptionButtonStyle"
                        Me.captionButtonStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(UIElementButtonStyle), Me.captionButtonStyle), UIElementButtonStyle)
                        Continue For
                    Case "HotTracking"
                        Me.hotTracking = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.hotTracking), Boolean)
                        Continue For
                    Case "DragWindowColor"
                        Me.dragWindowColor = DirectCast(Utils.DeserializeProperty(entry, GetType(Color), Me.dragWindowColor), Color)
                        Continue For
                    Case "DragWindowOpacity"
                        Me.dragWindowOpacity = DirectCast(Utils.DeserializeProperty(entry, GetType(Double), Me.dragWindowOpacity), Double)
                        Continue For
                    Case "CaptionButtonAlignment"
                        Me.captionButtonAlignment = DirectCast(Utils.DeserializeProperty(entry, GetType(CaptionButtonAlignment), Me.captionButtonAlignment), CaptionButtonAlignment)
                        Continue For
                    Case "ShowDisabledButtons"
                        Me.showDisabledButtons = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.showDisabledButtons), Boolean)
                        Continue For
                    Case "AnimationEnabled"
                        Me.animationEnabled = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.animationEnabled), Boolean)
                        Continue For
                    Case "AnimationSpeed"
                        Me.animationSpeed = DirectCast(Utils.DeserializeProperty(entry, GetType(AnimationSpeed), Me.animationSpeed), AnimationSpeed)
                        Continue For
                    Case "WindowStyle"
                        Me.windowStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(WindowStyle), Me.windowStyle), WindowStyle)
                        Continue For
                    Case "CaptionStyle"
                        Me.captionStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(CaptionStyle), Me.captionStyle), CaptionStyle)
                        Continue For
                    Case "ImageTransparentColor"
                        Me.imageTransparentColor = DirectCast(Utils.DeserializeProperty(entry, GetType(Color), Me.imageTransparentColor), Color)
                        Continue For
                    Case "AllowDrop"
                        Me.allowDrop = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.allowDrop), Boolean)
                        Continue For
                    Case "SupportThemes"
                        Me.SupportThemes = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.SupportThemes), Boolean)
                        Continue For
                    Case "AlphaBlendEnabled"
                        Me.AlphaBlendEnabled = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.AlphaBlendEnabled), Boolean)
                        Continue For
                    Case "FlatMode"
                        Me.FlatMode = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.FlatMode), Boolean)
                        Continue For
                    Case "AlphaBlendMode"
                        Me.AlphaBlendMode = DirectCast(Utils.DeserializeProperty(entry, GetType(AlphaBlendMode), Me.AlphaBlendMode), AlphaBlendMode)
                        Continue For
                    Case "CompressUnpinnedTabs"
                        Me.compressUnpinnedTabs = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.compressUnpinnedTabs), Boolean)
                        Continue For
                    Case "UnpinnedTabStyle"
                        Me.unpinnedTabStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinTabs.TabStyle), Me.unpinnedTabStyle), Infragistics.Win.UltraWinTabs.TabStyle)
                        Continue For
                    Case "UnpinnedTabHoverAction"
                        Me.unpinnedTabHoverAction = DirectCast(Utils.DeserializeProperty(entry, GetType(UnpinnedTabHoverAction), Me.unpinnedTabHoverAction), UnpinnedTabHoverAction)
                        Continue For
                    Case "LayoutStyle"
                        ' Reads the fallback through LayoutStyle but writes the _layoutStyle
                        ' field, and uses CType where the other cases use DirectCast.
                        Me._layoutStyle = CType(Utils.DeserializeProperty(entry, GetType(DockAreaLayoutStyle), Me.LayoutStyle), DockAreaLayoutStyle)
                        Continue For
                    Case "ShowMenuButton"
                        Me.showMenuButton = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.showMenuButton), DefaultableBoolean)
                        Continue For
                End Select

                ' Unpinned tab area entries have varying names that share the UnpinnedTabInfo
                ' prefix, so they are recognized by prefix rather than through the Select Case
                ' above; the Nothing check protects StartsWith.
                If entry.Name IsNot Nothing AndAlso entry.Name.StartsWith("UnpinnedTabInfo") Then
                    ' Passes Nothing as the fallback, and TryCast turns any result that is not an
                    ' UnpinnedTabAreaInfo into Nothing, so such entries are skipped.
                    Dim tabAreaInfo As UnpinnedTabAreaInfo = TryCast(Utils.DeserializeProperty(entry, GetType(UnpinnedTabAreaInfo), Nothing), UnpinnedTabAreaInfo)

                    If tabAreaInfo IsNot Nothing Then
                        If Me.serializedUnpinnedInfo Is Nothing Then
                            ' The array is allocated only when the first valid info arrives; with
                            ' four slots, indices 0 to 3, every TabAreaSide value has to convert
                            ' to an integer within that range.
                            Me.serializedUnpinnedInfo = New UnpinnedTabAreaInfo(3) {}
                        End If

                        ' The slot is chosen by the side rather than by entry order: an info whose
                        ' side converts to 2 always lands in slot 2, and a second entry for the
                        ' same side overwrites the first.
                        Dim index As Integer = CInt(tabAreaInfo.TabAreaSide)
                        Me.serializedUnpinnedInfo(index) = tabAreaInfo
                    End If
                End If
            Next entry

        End Sub

#End Region 'UltraDockManager Constructors

#Region "Properties"

#Region "Public Properties"

#Region "Appearances"

        ''' <summary>
        ''' Returns or sets a collection of Appearances.
        ''' </summary>
        ''' <value>Collection of Appearance objects.</value> 
        ''' <remarks><p class="body">Use this collection to adjust the appearance of the various areas of window docks.</p>
        ''' <p class="body">The <b>Default appearance object</b> for each entry in this collection determines the appearance of a specific area within a window dock.  </p>
        '''<p class="body">The <b>Default Appearance Object</b> property for each object assigned to this collection has an AppObjPropEnum enumeration that determines the appearance property area within the UltraDockManager that is affected by the object.  For example, an object assigned to the Default Appearance Object property with an AppObjPropEnum setting of <b>Caption</b> affects the appearance of the caption for each window. </p>
        ''' <p class="body">You modify the appearances of objects in the collection at run time, and can prevent a property from cascading down to child windows. For more information about how to adjust the appearance of the various areas of a UltraDockManager, see <b>Dock Manager Appearances</b> in the Developer's Guide.</p>
        ''' 
        '''<p class="body">This example demonstrates how to give every caption in a UltraDockManager a red background. </p>
        ''' <p class="body">Visual Basic version:</p>
        '''<code>
        '''Private Sub LoadDockingLayout(ByVal filename As String, ByVal myDockManager as UltraDockManager)
        '''
        ''' myDockManager.Appearances.Add(Infragistics.Win.UltraWinDock.AppObjPropEnum.Caption).BackColor=Color.Red
        '''
        '''End Sub</code>
        ''' <p class="body">Visual C# version:</p>
        '''<code>
        '''private void LoadDockingLayout(string filename,Infragistics.Win.UltraWinDock.UltraDockManager myDockManager)
        '''{
        '''myDockManager.Appearances.Add(Infragistics.Win.UltraWinDock.AppObjPropEnum.Caption).BackColor = Color.Red;
        '''}</code>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDockManager_P_Appearances")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Appearances() As AppearancesCollection
            Get
                ' Lazy creation means a reader never gets Nothing; the handler is attached only at
                ' creation, so repeated reads do not subscribe it again.
                If Me._appearances Is Nothing Then
                    Me._appearances = New AppearancesCollection(Me)
                    AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._appearances
            End Get

            Set(ByVal value As AppearancesCollection)
                ' A reference comparison lets reassigning the same collection do nothing at all,
                ' so the handler is not attached twice and no notification is sent.
                If value IsNot Me._appearances Then

                    ' The old collection is unhooked before the swap, so it can no longer route
                    ' sub-object changes into this manager once it has been replaced.
                    If Me._appearances IsNot Nothing Then
                        RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me._appearances = value

                    ' Assigning Nothing is allowed; the next read of Appearances then builds a
                    ' fresh, empty collection through the getter.
                    If Me._appearances IsNot Nothing Then
                        AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.NotifyPropChange(PropertyIds.Appearances)
                End If
            End Set
        End Property

        ' Hide this in the designer.
        ' 
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            ' A collection that was never created, or one that is empty, is not serialized, which
            ' keeps the designer from persisting an empty Appearances block.
            Return (Me._appearances IsNot Nothing AndAlso Me._appearances.Count > 0)
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearances()
            ' Does nothing when no collection exists, so resetting twice sends only one
            ' notification; otherwise it unhooks the handler before dropping the reference, which
            ' leaves the getter to build a new empty collection on the next read.
            If Me._appearances IsNot Nothing Then
                RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._appearances = Nothing
                Me.NotifyPropChange(PropertyIds.Appearances)
            End If

        End Sub

#End Region 'Appearances

#Region "ActivePane"

        ''' <summary>
        ''' Returns a reference to the currently active DockableControlPane. Read-only.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The ControlManager will keep track of 
        ''' which DockableControlPane has the current focus.
        ''' </p>
        ''' </remarks>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ActivePane() As DockableControlPane
            Get
                ' When no pane is recorded, this calls NotifyPossibleActivePaneChange before
                ' returning and then returns _activePane as it stands after that call.
                If Me._activePane Is Nothing Then
                    Me.NotifyPossibleActivePaneChange()
                End If
                Return Me._activePane
            End Get
        End Property

#End Region ' ActivePane

#Region "AutoHideDelay"
        ''' <summary>
        ''' Returns or sets the time preceding the hiding of a DockableControlPane after the mouse has left the pane.
        ''' </summary>
        ''' <value>Value in milliseconds (Default Value is 500 ms) </value>
        ''' <remarks>
        ''' <p class="body">You set the <b>AutoHideDelay</b> property to specify the amount of time between when the mouse leaves a hidden window and its automatic collapse.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraDockManager_P_AutoHideDelay")> _
        <DefaultValue(AutoHideDelayDefault)> _
        Public Property AutoHideDelay() As Integer
            Get
                Return Me._autoHideDelay
            End Get
            Set(ByVal value As Integer)

                ' The equality test uses the raw value before clamping; for example, setting -20
                ' when the delay is 500 stores 0 and notifies.
                If Me._autoHideDelay = value Then Return

                ' Math.Max keeps the delay at zero or above, so any negative input behaves as an
                ' immediate hide delay of 0 ms.
                Me._autoHideDelay = Math.Max(0, value)

                ' Notification comes after the field is stored, so listeners read the clamped
                ' value.
                NotifyPropChange(PropertyIds.AutoHideDelay)

            End Set
        End Property
#End Region ' AutoHideDelay 

#Region "BorderStyleUnpinnedTabArea"
        ''' <summary>
        ''' Returns or sets the border style of an unpinned tab area control as represented by the UIElementBorderStyle enumeration. Default value of <b>UIElementBorderStyle.Default</b>
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property sets or retrieves how the UnpinnedTabArea controls at the UltraDockManager's edges will be bordered.</p>
        ''' <p class="body">Unpinned tab areas are controls that act as buttons for unpinned windows, allowing the user to open and close them by clicking on the unpinned tab.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraDockManager_P_BorderStyleUnpinnedTabArea")> _
        <DefaultValue(UIElementBorderStyle.Default)> _
        Public Property BorderStyleUnpinnedTabArea() As UIElementBorderStyle

            Get
                Return Me._borderStyleUnpinnedTabArea
            End Get

            Set(ByVal value As UIElementBorderStyle)

                ' Returning early on an unchanged value means setting the current value never
                ' throws, even before the enum check runs, and skips the repaint.
                If Me._borderStyleUnpinnedTabArea = value Then Return

                ' Rejects integers cast to UIElementBorderStyle that are not defined members,
                ' throwing InvalidEnumArgumentException before any state changes, so the stored
                ' style is always a defined member.
                If Not [Enum].IsDefined(GetType(UIElementBorderStyle), value) Then Throw New InvalidEnumArgumentException("value", CInt(value), GetType(UIElementBorderStyle))
                Me._borderStyleUnpinnedTabArea = value
                ' The tab areas are invalidated before the notification so that the new border is
                ' drawn on the next paint, whatever the listeners go on to do.
                Me.InvalidateUnpinnedTabAreas(True, True)
                Me.NotifyPropChange(PropertyIds.BorderStyleUnpinnedTabArea)

            End Set
        End Property
#End Region ' BorderStyleUnpinnedTabArea 
#End Region ' Public Properties 

#End Region ' Properties

    End Class

End Namespace
