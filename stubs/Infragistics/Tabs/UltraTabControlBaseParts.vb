' Members of UltraTabControlBase (Infragistics.Win.UltraWinTabControl) that its files call but no file holds:
' its constructor, the tab and layout properties whose fields the files declare, the tab manager and provider, the
' page layout, and the design-time helpers. Written from the callers in Infragistics (UltraWinTabControl); a partial part of
' the class beside the stand-ins of the Tabs family.

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTabControl

    Partial Public MustInherit Class UltraTabControlBase

        ''' <summary>The keys of the control's events in its event list.</summary>
        Shared Sub New()
            EVENT_ACTIVETABCHANGING = New Object()
            EVENT_ACTIVETABCHANGED = New Object()
            EVENT_SELECTEDTABCHANGING = New Object()
            EVENT_SELECTEDTABCHANGED = New Object()
            EVENT_TABMOVING = New Object()
            EVENT_TABMOVED = New Object()
            EVENT_TABPAGERESIZED = New Object()
            EVENT_TABSCROLLING = New Object()
            EVENT_TABSCROLLED = New Object()
            EVENT_PERFORMINGACTION = New Object()
            EVENT_PERFORMEDACTION = New Object()
        End Sub

        Private _tabPageSize As Size = Size.Empty
        Private _tabHeaderAreaAppearanceHolderSet As Boolean

        ''' <summary>The tab manager of a tab control: the manager the control's provider answers for.</summary>
        Private Class TabControlTabManager
            Inherits TabManager

            Public Sub New(ByVal provider As ITabProvider)
                MyBase.New(provider)
            End Sub
        End Class

#Region "Tabs and managers"

        ''' <summary>The tabs of the control.</summary>
        <LocalizedDescription("LD_UltraTabControlBase_P_Tabs"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Tabs() As UltraTabsCollection
            Get
                If Me._tabs Is Nothing Then Me._tabs = New UltraTabsCollection(Me)
                Return Me._tabs
            End Get
        End Property

        ''' <summary>The visible tabs in their visible order.</summary>
        <Browsable(False)> _
        Public ReadOnly Property VisibleTabs() As VisibleTabsCollection
            Get
                Return Me.VisibleTabsWrapper.VisibleTabsCollection
            End Get
        End Property

        Friend ReadOnly Property VisibleTabsWrapper() As VisibleTabsCollectionWrapper
            Get
                If Me._visibleTabsWrapper Is Nothing Then Me._visibleTabsWrapper = New VisibleTabsCollectionWrapper(Me)
                Return Me._visibleTabsWrapper
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property TabManager() As TabManager
            Get
                If Me._tabManager Is Nothing Then
                    Me._tabManager = New TabControlTabManager(Me.TabProvider)
                    AddHandler Me.TabManager.SelectedTabItemChanging, AddressOf Me.OnManagerSelectedTabItemChanging
                    AddHandler Me.TabManager.SelectedTabItemChanged, AddressOf Me.OnManagerSelectedTabItemChanged
                    AddHandler Me.TabManager.TabItemMoving, AddressOf Me.OnManagerTabItemMoving
                    AddHandler Me.TabManager.TabItemMoved, AddressOf Me.OnManagerTabItemMoved
                    AddHandler Me.TabManager.TabScrolling, AddressOf Me.OnManagerTabScrolling
                    AddHandler Me.TabManager.TabScrolled, AddressOf Me.OnManagerTabScrolled
                End If
                Return Me._tabManager
            End Get
        End Property

        Friend ReadOnly Property TabProvider() As TabControlTabProvider
            Get
                If Me._tabProvider Is Nothing Then Me._tabProvider = New TabControlTabProvider(Me)
                Return Me._tabProvider
            End Get
        End Property

        ''' <summary>The control's main element.</summary>
        <Browsable(False)> _
        Public ReadOnly Property UIElement() As ControlUIElementBase
            Get
                Return Me.ControlUIElement
            End Get
        End Property

#End Region

#Region "State"

        Friend ReadOnly Property Initialized() As Boolean
            Get
                Return Not Me._initializing
            End Get
        End Property

        Friend ReadOnly Property Initializing() As Boolean
            Get
                Return Me._initializing
            End Get
        End Property

        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return Me.DesignMode
            End Get
        End Property

        ''' <summary>True when the tabs come from a data source (a tab strip bound to a list).</summary>
        Friend ReadOnly Property IsBound() As Boolean
            Get
                Dim strip As UltraTabStripControl = TryCast(Me, UltraTabStripControl)
                Return strip IsNot Nothing AndAlso strip.List IsNot Nothing
            End Get
        End Property

        Friend Property ConvertingInboxTab() As Boolean
            Get
                Return Me._convertingInboxTab
            End Get
            Set(ByVal value As Boolean)
                Me._convertingInboxTab = value
            End Set
        End Property

        Friend Property SharedControlBeingReparented() As Control
            Get
                Return Me._sharedControlBeingReparented
            End Get
            Set(ByVal value As Control)
                Me._sharedControlBeingReparented = value
            End Set
        End Property

        Friend ReadOnly Property AreTabsDisplayed() As Boolean
            Get
                Return Me.Tabs.VisibleTabsCount > 0
            End Get
        End Property

        Friend ReadOnly Property MSColors() As MicrosoftColorTable
            Get
                Return Office2003ColorTable.Colors
            End Get
        End Property

#End Region

#Region "Layout properties"

        <LocalizedDescription("LD_UltraTabControlBase_P_TabLayoutStyle")> _
        Public Property TabLayoutStyle() As TabLayoutStyle
            Get
                Return Me._tabLayoutStyle
            End Get
            Set(ByVal value As TabLayoutStyle)
                If value = Me._tabLayoutStyle Then Return
                Me._tabLayoutStyle = value
                Me.NotifyPropChange(UltraTabControlPropertyId.TabLayoutStyle)
            End Set
        End Property

        <LocalizedDescription("LD_UltraTabControlBase_P_TabOrientation")> _
        Public Property TabOrientation() As TabOrientation
            Get
                Return Me._tabOrientation
            End Get
            Set(ByVal value As TabOrientation)
                If value = Me._tabOrientation Then Return
                Me._tabOrientation = value
                Me.NotifyPropChange(UltraTabControlPropertyId.TabOrientation)
            End Set
        End Property

        <LocalizedDescription("LD_UltraTabControlBase_P_TextOrientation")> _
        Public Property TextOrientation() As TextOrientation
            Get
                Return Me._textOrientation
            End Get
            Set(ByVal value As TextOrientation)
                If value = Me._textOrientation Then Return
                Me._textOrientation = value
                Me.NotifyPropChange(UltraTabControlPropertyId.TextOrientation)
            End Set
        End Property

        <LocalizedDescription("LD_UltraTabControlBase_P_ViewStyle")> _
        Public Property ViewStyle() As ViewStyle
            Get
                Return Me._viewStyle
            End Get
            Set(ByVal value As ViewStyle)
                If value = Me._viewStyle Then Return
                Me._viewStyle = value
                Me.NotifyPropChange(UltraTabControlPropertyId.Style)
            End Set
        End Property

        Public Property TabButtonStyle() As UIElementButtonStyle
            Get
                Return Me._tabButtonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                If value = Me._tabButtonStyle Then Return
                Me._tabButtonStyle = value
                Me.NotifyPropChange(UltraTabControlPropertyId.Style)
            End Set
        End Property

        Public Property TabPadding() As Size
            Get
                Return Me._tabPadding
            End Get
            Set(ByVal value As Size)
                If value = Me._tabPadding Then Return
                Me._tabPadding = value
                Me.NotifyPropChange(UltraTabControlPropertyId.TabPadding)
            End Set
        End Property

        Public Property TabSize() As Size
            Get
                Return Me._tabSize
            End Get
            Set(ByVal value As Size)
                If value = Me._tabSize Then Return
                Me._tabSize = value
                Me.NotifyPropChange(UltraTabControlPropertyId.TabSize)
            End Set
        End Property

        Public Property TabsPerRow() As Integer
            Get
                Return Me._tabsPerRow
            End Get
            Set(ByVal value As Integer)
                If value = Me._tabsPerRow Then Return
                Me._tabsPerRow = value
                Me.NotifyPropChange(UltraTabControlPropertyId.TabsPerRow)
            End Set
        End Property

        Public Property UseMnemonics() As DefaultableBoolean
            Get
                Return Me._useMnemonics
            End Get
            Set(ByVal value As DefaultableBoolean)
                Me._useMnemonics = value
            End Set
        End Property

        Friend ReadOnly Property UseMnemonicsResolved() As Boolean
            Get
                Return Me._useMnemonics <> DefaultableBoolean.False
            End Get
        End Property

        Friend ReadOnly Property HotTrackResolved() As Boolean
            Get
                Return Me.HotTrack
            End Get
        End Property

        Friend ReadOnly Property IsVerticalTabOrientation() As Boolean
            Get
                Select Case Me._tabOrientation
                    Case TabOrientation.LeftTop, TabOrientation.LeftBottom, TabOrientation.RightTop, TabOrientation.RightBottom
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>The margins between the page area's border and the pages.</summary>
        Public ReadOnly Property TabPageMargins() As Margins
            Get
                If Me._tabPageMargins Is Nothing Then
                    Me._tabPageMargins = New Margins()
                    AddHandler Me._tabPageMargins.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._tabPageMargins
            End Get
        End Property

        ''' <summary>The size of the pages (setting it sizes the control round them).</summary>
        Public Property TabPageSize() As Size
            Get
                Return Me.TabPageRect.Size
            End Get
            Set(ByVal value As Size)
                Dim page As Rectangle = Me.TabPageRect
                Me.Size = New Size(Me.Width + value.Width - page.Width, Me.Height + value.Height - page.Height)
            End Set
        End Property

        ''' <summary>The area of the tab strip.</summary>
        Friend ReadOnly Property TabHeaderAreaRect() As Rectangle
            Get
                If Not Me.AreTabsDisplayed Then Return Rectangle.Empty
                Dim extent As Integer = Me.TabManager.GetRequiredExtent()
                Dim client As Rectangle = Me.ClientRectangle
                Select Case Me._tabOrientation
                    Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                        Return New Rectangle(client.X, client.Bottom - extent, client.Width, extent)
                    Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                        Return New Rectangle(client.X, client.Y, extent, client.Height)
                    Case TabOrientation.RightTop, TabOrientation.RightBottom
                        Return New Rectangle(client.Right - extent, client.Y, extent, client.Height)
                End Select
                Return New Rectangle(client.X, client.Y, client.Width, extent)
            End Get
        End Property

        ''' <summary>The area the pages stand in: the client area without the tab strip, the page border and margins.</summary>
        Friend ReadOnly Property TabPageRect() As Rectangle
            Get
                Dim rect As Rectangle = Me.ClientRectangle
                Dim header As Rectangle = Me.TabHeaderAreaRect
                Select Case Me._tabOrientation
                    Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                        rect.Height -= header.Height
                    Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                        rect.X += header.Width
                        rect.Width -= header.Width
                    Case TabOrientation.RightTop, TabOrientation.RightBottom
                        rect.Width -= header.Width
                    Case Else
                        rect.Y += header.Height
                        rect.Height -= header.Height
                End Select
                If TypeOf Me Is UltraTabControl Then rect.Inflate(-2, -2)
                If Me._tabPageMargins IsNot Nothing Then
                    rect = New Rectangle(rect.X + Me._tabPageMargins.Left, rect.Y + Me._tabPageMargins.Top, rect.Width - Me._tabPageMargins.Left - Me._tabPageMargins.Right, rect.Height - Me._tabPageMargins.Top - Me._tabPageMargins.Bottom)
                End If
                Return New Rectangle(rect.X, rect.Y, Math.Max(0, rect.Width), Math.Max(0, rect.Height))
            End Get
        End Property

#End Region

#Region "Pages"

        ''' <summary>A new page for the tab (the caller adds it to the controls); for no tab, the page of the shared
        ''' controls.</summary>
        Friend Function CreateTabPage(ByVal tab As UltraTab) As UltraTabPageControl
            If tab Is Nothing Then
                Dim sharedPage As New UltraTabSharedControlsPage()
                sharedPage.InitializeTabControl(Me)
                Return sharedPage
            End If
            Dim page As New UltraTabPageControl()
            page.InitializeTab(tab)
            Return page
        End Function

        Friend Sub PositionTabPages(ByVal forceReposition As Boolean)
            Me.PositionTabPages()
        End Sub

        Friend Sub PositionTabPages(ByVal forceReposition As Boolean, ByVal dirtyTabs As Boolean)
            If dirtyTabs Then Me.TabManager.Dirty(True, True, True)
            Me.PositionTabPages()
        End Sub

        ''' <summary>Shows the selected tab's page over the page area and hides the others.</summary>
        Friend Sub PositionTabPages()
            If Not TypeOf Me Is UltraTabControl Then Return
            Dim pageRect As Rectangle = Me.TabPageRect
            Dim selected As UltraTab = Me.SelectedTab
            For Each tab As UltraTab In Me.Tabs
                Dim page As UltraTabPageControl = tab.TabPage
                If page Is Nothing Then Continue For
                If tab Is selected Then
                    Me.ResizeTabPage(page, pageRect)
                    page.Visible = True
                    page.BringToFront()
                Else
                    page.Visible = False
                End If
            Next
            If Me._sharedControlsPage IsNot Nothing Then Me.ResizeTabPage(Me._sharedControlsPage, pageRect)
        End Sub

        Friend Sub ResizeTabPage(ByVal page As Control, ByVal rect As Rectangle)
            If page IsNot Nothing AndAlso page.Bounds <> rect Then page.Bounds = rect
        End Sub

        Friend Sub SetTabPageRegion()
        End Sub

        Friend Sub ShowSharedControlsPage()
            If Me._sharedControlsPage IsNot Nothing Then Me._sharedControlsPage.Visible = True
        End Sub

        ''' <summary>Moves the shared controls onto the tab's page.</summary>
        Friend Sub ReparentSharedControlsToTab(ByVal tab As UltraTab)
            If tab Is Nothing OrElse tab.TabPage Is Nothing OrElse Me._sharedControls Is Nothing Then Return
            For Each c As Control In Me._sharedControls
                If c.Parent IsNot tab.TabPage Then
                    Me._sharedControlBeingReparented = c
                    Try
                        c.Parent = tab.TabPage
                    Finally
                        Me._sharedControlBeingReparented = Nothing
                    End Try
                End If
            Next
        End Sub

        Friend Sub ReparentSharedControls()
            Me.ReparentSharedControlsToTab(Me.SelectedTab)
        End Sub

        Friend Sub RestoreTabOrder()
        End Sub

        ''' <summary>The text of a tab added at design time ("tab1", "tab2", ...).</summary>
        Friend Function GetNewTabText() As String
            Dim n As Integer = Me.Tabs.Count + 1
            Return "tab" & n.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

#End Region

#Region "Selection, focus and drawing"

        Friend Sub SetSelectedTab(ByVal tab As UltraTab)
            Me.TabManager.SelectedTabItem = tab
        End Sub

        Friend Sub InvalidateActiveTab()
            If Me._activeTab IsNot Nothing Then Me.TabManager.DirtyTabItem(Me._activeTab, True, False, False)
        End Sub

        Friend Function InternalSetFocus() As Boolean
            Return Me.Focus()
        End Function

        Friend Function InternalValidateContainer() As Boolean
            Return True
        End Function

        Friend Sub InternalFontChanged()
            Me.TabManager.DirtyFont()
        End Sub

        Friend Function GetActiveControl() As Control
            Dim container As ContainerControl = Me.GetContainerControl()
            Return If(container Is Nothing, Nothing, container.ActiveControl)
        End Function

        Friend Sub ReactivateControlIfVisible(ByVal control As Control)
            If control IsNot Nothing AndAlso control.Visible AndAlso control.CanFocus AndAlso Not control.Focused Then control.Focus()
        End Sub

        ''' <summary>Turns the control's (or a child's) drawing off and on.</summary>
        Friend Sub SetRedraw(ByVal redraw As Boolean, ByVal control As Control)
            If control Is Nothing Then Return
            If redraw Then
                control.ResumeLayout()
                control.Invalidate(True)
            Else
                control.SuspendLayout()
            End If
        End Sub

        Friend Sub AccessibilityNotifyClientsInternal(ByVal accEvent As AccessibleEvents, ByVal childID As Integer)
            Me.AccessibilityNotifyClients(accEvent, childID)
        End Sub

        Friend Function CreateTabAccessibilityInstance(ByVal tab As UltraTab) As AccessibleObject
            Return New TabManager.TabItemAccessibleObject(tab, Me.TabManager).AccessibleObject
        End Function

        Friend ReadOnly Property DrawTabThemed() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property DefaultStyleForCurrentViewStyle() As UltraTabControlStyle
            Get
                Return If(Me._viewStyle = ViewStyle.VisualStudio2005, UltraTabControlStyle.VisualStudio2005, UltraTabControlStyle.Default)
            End Get
        End Property

        Friend ReadOnly Property NotePageEarMarkTopLeft() As Image
            Get
                Return Me.EarMarkImage(0)
            End Get
        End Property

        Friend ReadOnly Property NotePageEarMarkTopRight() As Image
            Get
                Return Me.EarMarkImage(1)
            End Get
        End Property

        ''' <summary>A note page's ear mark: a small plain triangle.</summary>
        Private Function EarMarkImage(ByVal index As Integer) As Image
            If Me.cachedImages(index) Is Nothing Then
                Dim bmp As New Bitmap(12, 12)
                Using g As Graphics = Graphics.FromImage(bmp)
                    Dim pts As Point() = If(index = 0, New Point() {New Point(0, 0), New Point(11, 0), New Point(0, 11)}, New Point() {New Point(0, 0), New Point(11, 0), New Point(11, 11)})
                    g.FillPolygon(SystemBrushes.ControlDark, pts)
                End Using
                Me.cachedImages(index) = bmp
            End If
            Return Me.cachedImages(index)
        End Function

        Friend Sub AdjustAppearancePropertiesForTabOrientation(ByRef gradientLight As Color, ByRef gradientDark As Color, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        End Sub

        ''' <summary>The appearance of the page area (the client area appearance, then the control's).</summary>
        Friend Sub ResolveClientAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasClientAreaAppearance Then Me.ClientAreaAppearance.MergeData(appearance, requestedProps)
            If Me.HasAppearance Then Me.Appearance.MergeData(appearance, requestedProps)
        End Sub

        ''' <summary>The appearance every tab starts from: the control's.</summary>
        Friend Sub ResolveDefaultTabAppearance(ByVal tab As UltraTab, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasAppearance Then Me.Appearance.MergeData(appearance, requestedProps)
        End Sub

        Friend ReadOnly Property HasTabHeaderAreaAppearance() As Boolean
            Get
                Return Me.tabHeaderAreaAppearanceHolder IsNot Nothing AndAlso Me.tabHeaderAreaAppearanceHolder.HasAppearance
            End Get
        End Property

        Friend ReadOnly Property HasTabListButtonAppearance() As Boolean
            Get
                Return Me.tabListButtonAppearanceHolder IsNot Nothing AndAlso Me.tabListButtonAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>Performs a key action (select the next tab, ...): True when it was done.</summary>
        Public Function PerformAction(ByVal action As UltraTabControlAction) As Boolean
            Dim current As ITabItem = If(CType(Me._activeTab, ITabItem), Me.TabManager.SelectedTabItem)
            Dim target As ITabItem = Nothing
            Select Case action
                Case UltraTabControlAction.SelectNextTab, UltraTabControlAction.ActivateNextTab, UltraTabControlAction.NavigateNextTab, UltraTabControlAction.NavigateRight, UltraTabControlAction.NavigateDown
                    target = Me.TabManager.GetNextSelectableTabItem(current, True)
                Case UltraTabControlAction.SelectPreviousTab, UltraTabControlAction.ActivatePreviousTab, UltraTabControlAction.NavigatePreviousTab, UltraTabControlAction.NavigateLeft, UltraTabControlAction.NavigateUp
                    target = Me.TabManager.GetPreviousSelectableTabItem(current, True)
                Case UltraTabControlAction.SelectFirstTab, UltraTabControlAction.ActivateFirstTab, UltraTabControlAction.NavigateToFirstTab
                    target = Me.TabManager.FirstVisibleTabItem
                Case UltraTabControlAction.SelectLastTab, UltraTabControlAction.ActivateLastTab, UltraTabControlAction.NavigateToLastTab
                    target = Me.TabManager.LastVisibleTabItem
                Case UltraTabControlAction.SelectActiveTab
                    target = Me._activeTab
            End Select
            If target Is Nothing Then Return False
            Dim args As New PerformingActionEventArgs(action)
            Me.RaiseEvent(UltraTabControlEventId.PerformingAction, args)
            If args.Cancel Then Return False
            Me.TabManager.SelectedTabItem = target
            Me.RaiseEvent(UltraTabControlEventId.PerformedAction, New PerformedActionEventArgs(action))
            Return True
        End Function

#End Region

#Region "Initialization and design time"

        Protected Overridable Sub OnBeginInit()
            Me._initializing = True
        End Sub

        Protected Overridable Sub OnEndInit()
            Me._initializing = False
            Me.PerformDelayedInitialize()
        End Sub

        Friend Sub PerformDelayedInitialize()
            If Not Me.delayedInitializePending Then Return
            Me.delayedInitializePending = False
            If Me._initialSelectedTab IsNot Nothing Then Me.TabManager.SelectedTabItem = Me._initialSelectedTab
            Me.PositionTabPages()
        End Sub

        Private Sub OnTabControlAddedAfterLoad()
            Me.PositionTabPages()
        End Sub

        Friend Function CreateTransaction(ByVal description As String) As DesignerTransaction
            Dim host As IDesignerHost = If(Me.Site Is Nothing, Nothing, TryCast(Me.Site.GetService(GetType(IDesignerHost)), IDesignerHost))
            Return If(host Is Nothing, Nothing, host.CreateTransaction(description))
        End Function

        Friend Sub HookComponentChangeService()
            Me.hookedIntoComponentChangeService = True
        End Sub

        Friend Sub UnhookComponentChangeService()
            Me.hookedIntoComponentChangeService = False
        End Sub

        ''' <summary>The handler the control's appearances and sub-objects report their changes to
        ''' (OnSubObjectPropChanged).</summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If Me._subObjectPropChangeHandler Is Nothing Then Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                Return Me._subObjectPropChangeHandler
            End Get
        End Property

#End Region

    End Class

End Namespace
