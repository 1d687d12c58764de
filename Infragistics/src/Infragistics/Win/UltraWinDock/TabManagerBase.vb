' Common base for the dock tab managers: it adapts the shared TabManager to a DockableGroupPane
' and supplies a complete default ITabProvider implementation. It owns the tab list, the space
' available to the tab area and a fixed tab width and height. Each setter that really changes one
' of these marks the layout dirty so TabManager recalculates it. Values tied to the dock manager
' (hot tracking, images, scroll button style, fonts, color maps) are read through the group's
' UltraDockManager and fall back to fixed defaults when there is none. Derived managers
' re-implement ITabProvider and replace only the members that differ; the rest keep the mappings
' here.
#Region "Infragistics Namespace Imports"
Imports Infragistics.Win.UltraWinTabs
#End Region

Namespace Infragistics.Win.UltraWinDock
    Public MustInherit Class TabManagerBase
        Inherits TabManager
        Implements ITabProvider

#Region "Member Vars"

        ''' <summary>
        ''' Owning group; Manager and the hot-track, image and scroll-button members dereference it.
        ''' </summary>
        Private _group As DockableGroupPane = Nothing

        ''' <summary>
        ''' Size the tab area may occupy, reported as MaxAvailableTabAreaSize; it stays Empty until
        ''' first assigned.
        ''' </summary>
        Private _availableSize As Size = Size.Empty

        ''' <summary>
        ''' Created on first use by Tabs.
        ''' </summary>
        Private _tabs As TabsCollection = Nothing

        ''' <summary>
        ''' TabHeight and TabWidth feed TabSize; both start at 0.
        ''' </summary>
        Private _tabHeight As Integer = 0
        Private _tabWidth As Integer = 0

#End Region ' Member Vars

#Region "Constructor"

        Friend Sub New(ByVal group As DockableGroupPane)
            ' Nothing is passed to TabManager's constructor, and the group is stored only after
            ' that call, so the group isn't set while the base constructor runs.
            MyBase.New(Nothing)

            Me._group = group
        End Sub

#End Region ' Constructor

#Region "Properties"

#Region "Private"

        Friend ReadOnly Property Group() As DockableGroupPane
            Get
                Return Me._group
            End Get
        End Property

        Friend Property AvailableSize() As Size
            Get
                Return Me._availableSize
            End Get
            Set(ByVal value As Size)
                ' Assigning the size already held is ignored, so no relayout is triggered.
                If value = Me._availableSize Then
                    Return
                End If

                Me._availableSize = value
                ' Going by DirtyTabInfo's argument order, this sets the invalidate and all-metrics
                ' flags but not the collection flag.
                Me.Dirty(True, False, True)
            End Set
        End Property

        Friend ReadOnly Property Tabs() As TabsCollection
            Get
                If Me._tabs Is Nothing Then
                    ' The collection is created on first access, given this manager and kept from
                    ' then on.
                    Me._tabs = New TabsCollection(Me)
                End If

                Return Me._tabs
            End Get
        End Property


        Friend Property TabHeight() As Integer
            Get
                Return Me._tabHeight
            End Get
            Set(ByVal value As Integer)
                If value = Me._tabHeight Then
                    Return
                End If

                Me._tabHeight = value

                ' Only all metrics are marked dirty, without the invalidate flag that
                ' AvailableSize also sets.
                Me.Dirty(False, False, True)
            End Set
        End Property

        Friend Property TabWidth() As Integer
            Get
                Return Me._tabWidth
            End Get
            Set(ByVal value As Integer)
                If value = Me._tabWidth Then
                    Return
                End If

                Me._tabWidth = value

                ' Dirtied the same way as TabHeight.
                Me.Dirty(False, False, True)
            End Set
        End Property

        Friend ReadOnly Property Manager() As UltraDockManager
            Get
                ' Read through Group on every call, so it follows the group's current manager and
                ' is Nothing while the group has none.
                Return Me.Group.Manager
            End Get
        End Property

#End Region ' Private

#End Region ' Properties

#Region "Methods"

#Region "Private"

        ''' <summary>
        ''' Splits a TabManagerChangeType flag set into Dirty's three flags and a separate font
        ''' reset. For example, Invalidate Or Font calls Dirty(True, False, False) and then
        ''' DirtyFont, while Font alone skips Dirty entirely.
        ''' </summary>
        Friend Sub DirtyTabInfo(ByVal changeType As Utilities.TabManagerChangeType)
            Dim invalidate As Boolean = 0 <> (changeType And _
                Utilities.TabManagerChangeType.Invalidate)

            Dim tabCollection As Boolean = 0 <> (changeType And _
                Utilities.TabManagerChangeType.Collection)

            Dim allMetrics As Boolean = 0 <> (changeType And _
                Utilities.TabManagerChangeType.AllMetrics)

            Dim font As Boolean = 0 <> (changeType And _
                Utilities.TabManagerChangeType.Font)

            ' Dirty is called only when at least one of its three flags is set.
            If invalidate OrElse tabCollection OrElse allMetrics Then
                Me.Dirty(invalidate, tabCollection, allMetrics)
            End If

            If font Then
                Me.DirtyFont()
            End If
        End Sub

#End Region ' Private

#Region "Overrides"

        Protected Overrides Function GetImageColorMapTable(ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem, _
            ByVal appearanceImage As Object) As System.Drawing.Imaging.ColorMap()

            Dim dockManager As UltraDockManager = Me.Manager

            ' Without a dock manager no color map is returned.
            If dockManager Is Nothing Then
                Return Nothing
            End If

            Return dockManager.GetImageColorMapTable(appearanceImage)
        End Function

#End Region ' Overrides

#End Region ' Methods

#Region "ITabProvider Members"


        ''' <summary>
        ''' Tabs are reported as not movable by dragging.
        ''' </summary>
        Private ReadOnly Property AllowTabMoving() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabProvider.AllowTabMoving
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Off here; both derived managers re-implement AutoSelect with their own rules.
        ''' </summary>
        Private ReadOnly Property AutoSelect() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabProvider.AutoSelect
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property AutoSelectDelay() As Integer Implements Infragistics.Win.UltraWinTabs.ITabProvider.AutoSelectDelay
            Get
                Return 250
            End Get
        End Property

        ''' <summary>
        ''' The font the dock manager builds for this manager is preferred.
        ''' </summary>
        Private Function CreateMetricsFont() As System.Drawing.Font Implements Infragistics.Win.UltraWinTabs.ITabProvider.CreateMetricsFont
            Dim metricsFont As Font = Nothing

            Dim dockManager As UltraDockManager = Me.Manager

            If Not dockManager Is Nothing Then
                metricsFont = dockManager.CreateMetricsFont(Me)
            End If

            If metricsFont Is Nothing Then
                ' With no manager, or when the manager returns Nothing, a clone of
                ' Control.DefaultFont is returned, so the caller receives its own Font instance
                ' rather than the shared default.
                Return TryCast(System.Windows.Forms.Control.DefaultFont.Clone(), Font)
            End If

            Return metricsFont
        End Function

        Private ReadOnly Property HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix Implements Infragistics.Win.UltraWinTabs.ITabProvider.HotkeyPrefix
            Get
                Return System.Drawing.Text.HotkeyPrefix.Show
            End Get
        End Property

        Private ReadOnly Property HotTrack() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabProvider.HotTrack
            Get
                Dim dockManager As UltraDockManager = Me._group.Manager

                ' Hot tracking follows the dock manager's HotTracking setting and is False without
                ' a manager.
                Return Not dockManager Is Nothing AndAlso dockManager.HotTracking
            End Get
        End Property

        ''' <summary>
        ''' Without a dock manager the image members fall back to no image list, a 16 x 16 image
        ''' size, Color.Transparent and ScaleImage.OnlyWhenNeeded.
        ''' </summary>
        Private ReadOnly Property ImageList() As System.Windows.Forms.ImageList Implements Infragistics.Win.UltraWinTabs.ITabProvider.ImageList
            Get
                Dim dockManager As UltraDockManager = Me._group.Manager

                If Not dockManager Is Nothing Then
                    Return dockManager.ImageList
                End If

                Return Nothing
            End Get
        End Property

        Private ReadOnly Property ImageSize() As System.Drawing.Size Implements Infragistics.Win.UltraWinTabs.ITabProvider.ImageSize
            Get
                Dim dockManager As UltraDockManager = Me._group.Manager

                If Not dockManager Is Nothing Then
                    Return dockManager.ImageSizeTabResolved
                End If

                Return New Size(16, 16)
            End Get
        End Property

        Private ReadOnly Property ImageTransparentColor() As System.Drawing.Color Implements Infragistics.Win.UltraWinTabs.ITabProvider.ImageTransparentColor
            Get
                Dim dockManager As UltraDockManager = Me._group.Manager

                If Not dockManager Is Nothing Then
                    Return dockManager.ImageTransparentColor
                End If

                Return Color.Transparent
            End Get
        End Property

        Private ReadOnly Property InterRowSpacing() As Infragistics.Win.DefaultableInteger Implements Infragistics.Win.UltraWinTabs.ITabProvider.InterRowSpacing
            Get
                Return Infragistics.Win.DefaultableInteger.Default
            End Get
        End Property

        Private ReadOnly Property InterTabSpacing() As Infragistics.Win.DefaultableInteger Implements Infragistics.Win.UltraWinTabs.ITabProvider.InterTabSpacing
            Get
                Return Infragistics.Win.DefaultableInteger.Default
            End Get
        End Property

        Private Function GetMarshallingControl() As System.Windows.Forms.Control Implements Infragistics.Win.UltraWinTabs.ITabProvider.GetMarshallingControl
            Return Nothing
        End Function

        ''' <summary>
        ''' Reports AvailableSize, so changing AvailableSize both dirties the layout and changes the
        ''' limit it is recalculated against.
        ''' </summary>
        Private ReadOnly Property MaxAvailableTabAreaSize() As System.Drawing.Size Implements Infragistics.Win.UltraWinTabs.ITabProvider.MaxAvailableTabAreaSize
            Get
                Return Me.AvailableSize
            End Get
        End Property

        Private ReadOnly Property MaxTabWidth() As Integer Implements Infragistics.Win.UltraWinTabs.ITabProvider.MaxTabWidth
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' One row, in line with the single-row layout styles that this class and both derived
        ''' managers report.
        ''' </summary>
        Private ReadOnly Property MaxVisibleTabRows() As Integer Implements Infragistics.Win.UltraWinTabs.ITabProvider.MaxVisibleTabRows
            Get
                Return 1
            End Get
        End Property

        Private ReadOnly Property MinTabWidth() As Integer Implements Infragistics.Win.UltraWinTabs.ITabProvider.MinTabWidth
            Get
                Return 0
            End Get
        End Property

        Private ReadOnly Property MultiRowSelectionStyle() As Infragistics.Win.UltraWinTabs.MultiRowSelectionStyle Implements Infragistics.Win.UltraWinTabs.ITabProvider.MultiRowSelectionStyle
            Get
                Return Infragistics.Win.UltraWinTabs.MultiRowSelectionStyle.DefaultForStyle
            End Get
        End Property

        Private ReadOnly Property ScaleImages() As ScaleImage Implements Infragistics.Win.UltraWinTabs.ITabProvider.ScaleImages
            Get
                Dim dockManager As UltraDockManager = Me._group.Manager

                If Not dockManager Is Nothing Then
                    Return dockManager.ScaleImages
                End If

                Return ScaleImage.OnlyWhenNeeded
            End Get
        End Property

        Private ReadOnly Property ScrollArrowStyle() As Infragistics.Win.UltraWinTabs.ScrollArrowStyle Implements Infragistics.Win.UltraWinTabs.ITabProvider.ScrollArrowStyle
            Get
                Return Infragistics.Win.UltraWinTabs.ScrollArrowStyle.Default
            End Get
        End Property

        Private ReadOnly Property ScrollButtons() As Infragistics.Win.UltraWinTabs.TabScrollButtons Implements Infragistics.Win.UltraWinTabs.ITabProvider.ScrollButtons
            Get
                Return TabScrollButtons.Automatic
            End Get
        End Property

        Private ReadOnly Property ScrollButtonStyle() As Infragistics.Win.UIElementButtonStyle Implements Infragistics.Win.UltraWinTabs.ITabProvider.ScrollButtonStyle
            Get
                ' Scroll buttons take the dock manager's resolved caption button style, or Default
                ' when there is no manager.
                Dim dockManager As UltraDockManager = Me._group.Manager

                If Not dockManager Is Nothing Then
                    Return dockManager.CaptionButtonStyleResolved
                End If

                Return UIElementButtonStyle.Default
            End Get
        End Property

        Private ReadOnly Property ScrollButtonTypes() As Infragistics.Win.UltraWinTabs.ScrollButtonTypes Implements Infragistics.Win.UltraWinTabs.ITabProvider.ScrollButtonTypes
            Get
                Return Infragistics.Win.UltraWinTabs.ScrollButtonTypes.NextPrevious
            End Get
        End Property

        Private ReadOnly Property ScrollTrackExtent() As Integer Implements Infragistics.Win.UltraWinTabs.ITabProvider.ScrollTrackExtent
            Get
                Return 32
            End Get
        End Property

        ''' <summary>
        ''' Leaves appearance and requestedProps unchanged; GroupTabManager and UnpinnedTabManager
        ''' re-implement this member.
        ''' </summary>
        Private Sub ResolveDefaultAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags) Implements Infragistics.Win.UltraWinTabs.ITabProvider.ResolveDefaultAppearance

        End Sub

        Private Sub ResolveClientAreaAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags) Implements Infragistics.Win.UltraWinTabs.ITabProvider.ResolveClientAreaAppearance
            ' The client area appearance is resolved by the group.
            Me.Group.ResolveClientAreaAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' Like the default appearance, scroll button and scroll track appearance resolution
        ''' changes nothing here.
        ''' </summary>
        Private Sub ResolveScrollButtonAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags) Implements Infragistics.Win.UltraWinTabs.ITabProvider.ResolveScrollButtonAppearance

        End Sub

        Private Sub ResolveScrollTrackAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags) Implements Infragistics.Win.UltraWinTabs.ITabProvider.ResolveScrollTrackAppearance

        End Sub

        Private ReadOnly Property TabLayoutStyle() As Infragistics.Win.UltraWinTabs.TabLayoutStyle Implements Infragistics.Win.UltraWinTabs.ITabProvider.TabLayoutStyle
            Get
                Return Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowAutoSize
            End Get
        End Property

        Private ReadOnly Property TabOrientation() As Infragistics.Win.UltraWinTabs.TabOrientation Implements Infragistics.Win.UltraWinTabs.ITabProvider.TabOrientation
            Get
                Return Infragistics.Win.UltraWinTabs.TabOrientation.Default
            End Get
        End Property

        Private ReadOnly Property TabPadding() As System.Drawing.Size Implements Infragistics.Win.UltraWinTabs.ITabProvider.TabPadding
            Get
                Return New Size(1, 1)
            End Get
        End Property

        ''' <summary>
        ''' Builds a TabState flag set. Selected is added when the tab is the SelectedTabItem,
        ''' Active when it is a pane that is active, and Hot when hot tracking is on and it is the
        ''' HotTrackTabItem. A selected, active, hovered pane with hot tracking on yields Normal Or
        ''' Selected Or Active Or Hot, and a tab that isn't a pane is never Active.
        ''' </summary>
        Private Function GetTabItemState(ByVal tab As Infragistics.Win.UltraWinTabs.ITabItem) As Infragistics.Win.UltraWinTabs.TabState Implements Infragistics.Win.UltraWinTabs.ITabProvider.GetTabItemState
            Dim state As TabState = TabState.Normal

            If Me.SelectedTabItem Is tab Then
                state = state Or TabState.Selected
            End If

            Dim pane As DockablePaneBase = TryCast(tab, DockablePaneBase)
            If Not pane Is Nothing AndAlso pane.IsActive Then
                state = state Or TabState.Active
            End If

            ' HotTrack is read through TabProvider, not through this class's private member.
            If Me.TabProvider.HotTrack AndAlso _
                Me.HotTrackTabItem Is tab Then
                state = state Or TabState.Hot
            End If

            Return state
        End Function

        Private ReadOnly Property Tabs1() As System.Collections.IList Implements Infragistics.Win.UltraWinTabs.ITabProvider.Tabs
            Get
                ' Hands out Tabs, creating the collection on first use, as the provider's tab
                ' list.
                Return Me.Tabs
            End Get
        End Property

        Private ReadOnly Property TabSize() As System.Drawing.Size Implements Infragistics.Win.UltraWinTabs.ITabProvider.TabSize
            Get
                ' Built from TabWidth and TabHeight; with neither set it is 0 x 0.
                Return New Size(Me.TabWidth, Me.TabHeight)
            End Get
        End Property

        Private ReadOnly Property TabsPerRow() As Integer Implements Infragistics.Win.UltraWinTabs.ITabProvider.TabsPerRow
            Get
                Return 3
            End Get
        End Property

        Private ReadOnly Property Style() As Infragistics.Win.UltraWinTabs.TabStyle Implements Infragistics.Win.UltraWinTabs.ITabProvider.Style
            Get
                Return Infragistics.Win.UltraWinTabs.TabStyle.Default
            End Get
        End Property

        Private ReadOnly Property TabButtonStyle() As Infragistics.Win.UIElementButtonStyle Implements Infragistics.Win.UltraWinTabs.ITabProvider.TabButtonStyle
            Get
                Return UIElementButtonStyle.Default
            End Get
        End Property

        Private ReadOnly Property ShowButtonSeparators() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabProvider.ShowButtonSeparators
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property ShowCloseButton() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabProvider.ShowCloseButton
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ShowFocus() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabProvider.ShowFocus
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ShowToolTips() As Boolean Implements Infragistics.Win.UltraWinTabs.ITabProvider.ShowToolTips
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property TextOrientation() As Infragistics.Win.UltraWinTabs.TextOrientation Implements Infragistics.Win.UltraWinTabs.ITabProvider.TextOrientation
            Get
                Return Infragistics.Win.UltraWinTabs.TextOrientation.Default
            End Get
        End Property

        Private ReadOnly Property VisibleTabsCount() As Integer Implements Infragistics.Win.UltraWinTabs.ITabProvider.VisibleTabsCount
            Get
                ' The base count is always 0; both derived managers re-implement it with a real
                ' count.
                Return 0
            End Get
        End Property

        Private Function GetTabParentAccessibleObject() As System.Windows.Forms.AccessibleObject Implements Infragistics.Win.UltraWinTabs.ITabProvider.GetTabParentAccessibleObject
            Return Nothing
        End Function


#End Region

    End Class
End Namespace
