' Stand-in for the control vendor's TabManager (Infragistics.Win.UltraWinTabs), which is not in the code base: keeps
' the selected, first displayed and hot tab of a tab provider and measures its tab strip. Written from the callers
' in Infragistics (UltraWinTabs' TabInfo and the dock manager's tab managers); TabGroupUIElement shows the strip.

Namespace Infragistics.Win.UltraWinTabs

    Partial Public MustInherit Class TabManager
        Inherits Infragistics.Shared.SubObjectBase

        ''' <summary>What a tab manager reports changes of.</summary>
        Public Enum TabManagerPropertyIds
            SelectedTab
            Tabs
        End Enum

        Private _provider As ITabProvider
        Private _selectedTabItem As ITabItem
        Private _firstDisplayedTabItem As ITabItem
        Private _hotTrackTabItem As ITabItem
        Private _metricsDirty As Boolean = True
        Private _tabAreaSize As Size = Size.Empty
        Private _tabGroupElement As TabGroupUIElement

        Protected Sub New(ByVal provider As ITabProvider)
            Me._provider = provider
        End Sub

        ''' <summary>The provider given to the constructor, else the manager itself when it is a provider.</summary>
        Public ReadOnly Property TabProvider() As ITabProvider
            Get
                If Me._provider Is Nothing Then Return TryCast(Me, ITabProvider)
                Return Me._provider
            End Get
        End Property

        Public Property SelectedTabItem() As ITabItem
            Get
                If Me._selectedTabItem Is Nothing Then Return Me.DefaultSelectedTabItem
                Return Me._selectedTabItem
            End Get
            Set(ByVal value As ITabItem)
                If value Is Me._selectedTabItem Then Return
                Dim cancel As Boolean = False
                Me.SelectingTabItem(value, cancel)
                If cancel Then Return
                Dim previous As ITabItem = Me._selectedTabItem
                Me._selectedTabItem = value
                If Me._tabGroupElement IsNot Nothing Then Me._tabGroupElement.DirtyChildElements(True)
                Me.NotifyPropChange(TabManagerPropertyIds.SelectedTab)
                Me.SelectedTabItemSet(previous)
            End Set
        End Property

        ''' <summary>A tab is about to be selected: the Tabs family's part raises SelectedTabItemChanging here.</summary>
        Partial Private Sub SelectingTabItem(ByVal tab As ITabItem, ByRef cancel As Boolean)
        End Sub

        ''' <summary>A tab was selected: the Tabs family's part raises SelectedTabItemChanged here.</summary>
        Partial Private Sub SelectedTabItemSet(ByVal previous As ITabItem)
        End Sub

        ''' <summary>The tab selected when none has been: the first visible one.</summary>
        Protected Overridable ReadOnly Property DefaultSelectedTabItem() As ITabItem
            Get
                Return Me.FirstVisibleTabItem
            End Get
        End Property

        Public Property FirstDisplayedTabItem() As ITabItem
            Get
                If Me._firstDisplayedTabItem Is Nothing Then Return Me.FirstVisibleTabItem
                Return Me._firstDisplayedTabItem
            End Get
            Set(ByVal value As ITabItem)
                Me._firstDisplayedTabItem = value
            End Set
        End Property

        Public ReadOnly Property FirstVisibleTabItem() As ITabItem
            Get
                For Each tab As ITabItem In Me.VisibleTabs
                    Return tab
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>The tab under the mouse.</summary>
        Public ReadOnly Property HotTrackTabItem() As ITabItem
            Get
                Return Me._hotTrackTabItem
            End Get
        End Property

        ''' <summary>The provider's tabs that are visible, in order.</summary>
        Public ReadOnly Property VisibleTabs() As ArrayList
            Get
                Dim list As New ArrayList()
                Dim provider As ITabProvider = Me.TabProvider
                If provider Is Nothing OrElse provider.Tabs Is Nothing Then Return list
                For Each tab As ITabItem In provider.Tabs
                    If tab IsNot Nothing AndAlso tab.Visible Then list.Add(tab)
                Next
                Return list
            End Get
        End Property

        ''' <summary>True when the tabs stand on the left or right (their strip is vertical).</summary>
        Public ReadOnly Property IsVertical() As Boolean
            Get
                Dim provider As ITabProvider = Me.TabProvider
                If provider Is Nothing Then Return False
                Select Case provider.TabOrientation
                    Case TabOrientation.LeftTop, TabOrientation.LeftBottom, TabOrientation.RightTop, TabOrientation.RightBottom
                        Return True
                End Select
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property TabLineHeight() As Integer
            Get
                Return 0
            End Get
        End Property

        Protected Overridable ReadOnly Property SpaceBeforeTabs() As Integer
            Get
                Return 2
            End Get
        End Property

        Protected Overridable ReadOnly Property SpaceAfterTabs() As Integer
            Get
                Return 2
            End Get
        End Property

        ''' <summary>The extent of one tab across the strip: the metrics font's height with the padding and image.</summary>
        Public ReadOnly Property TabHeight() As Integer
            Get
                Dim provider As ITabProvider = Me.TabProvider
                Dim height As Integer = SystemFonts.DefaultFont.Height
                If provider IsNot Nothing Then
                    Dim font As Font = provider.CreateMetricsFont()
                    If font IsNot Nothing Then
                        height = font.Height
                        font.Dispose()
                    End If
                    height = Math.Max(height, provider.ImageSize.Height) + 2 * Math.Max(0, provider.TabPadding.Height)
                End If
                Return height + 4 + Me.TabLineHeight
            End Get
        End Property

        ''' <summary>The size of the tab strip: the tab height across, and the text of every visible tab along.</summary>
        Public ReadOnly Property TabAreaSize() As Size
            Get
                If Me._metricsDirty Then
                    Dim length As Integer = Me.SpaceBeforeTabs + Me.SpaceAfterTabs
                    Dim provider As ITabProvider = Me.TabProvider
                    Dim font As Font = If(provider Is Nothing, Nothing, provider.CreateMetricsFont())
                    For Each tab As ITabItem In Me.VisibleTabs
                        length += Me.MeasureTab(tab, font)
                    Next
                    If font IsNot Nothing Then font.Dispose()
                    Me._tabAreaSize = If(Me.IsVertical, New Size(Me.TabHeight, length), New Size(length, Me.TabHeight))
                    Me._metricsDirty = False
                End If
                Return Me._tabAreaSize
            End Get
        End Property

        ''' <summary>The length of one tab along the strip.</summary>
        Friend Function MeasureTab(ByVal tab As ITabItem, ByVal font As Font) As Integer
            If tab.FixedWidth > 0 Then Return tab.FixedWidth
            Dim text As String = If(tab.Text, String.Empty)
            Dim width As Integer = TextRenderer.MeasureText(text, If(font, SystemFonts.DefaultFont)).Width + 8
            If tab.ImageSize.Width > 0 Then width += tab.ImageSize.Width + 2
            Dim provider As ITabProvider = Me.TabProvider
            If provider IsNot Nothing AndAlso provider.MinTabWidth > 0 Then width = Math.Max(width, provider.MinTabWidth)
            Return width
        End Function

        ''' <summary>Marks the metrics, the tab list or the display as out of date and tells the listeners.</summary>
        Public Sub Dirty(ByVal invalidate As Boolean, ByVal collection As Boolean, ByVal metrics As Boolean)
            If metrics OrElse collection Then Me._metricsDirty = True
            If collection AndAlso Me._firstDisplayedTabItem IsNot Nothing AndAlso Not Me.VisibleTabs.Contains(Me._firstDisplayedTabItem) Then
                Me._firstDisplayedTabItem = Nothing
            End If
            If collection AndAlso Me._selectedTabItem IsNot Nothing Then
                Dim provider As ITabProvider = Me.TabProvider
                If provider IsNot Nothing AndAlso provider.Tabs IsNot Nothing AndAlso Not provider.Tabs.Contains(Me._selectedTabItem) Then Me._selectedTabItem = Nothing
            End If
            If Me._tabGroupElement IsNot Nothing Then Me._tabGroupElement.DirtyChildElements(invalidate)
            Me.NotifyPropChange(TabManagerPropertyIds.Tabs)
        End Sub

        ''' <summary>A change in one tab: its size may have changed.</summary>
        Public Sub DirtyTabItem(ByVal tab As ITabItem, ByVal invalidate As Boolean, ByVal collection As Boolean, ByVal metrics As Boolean)
            Me.Dirty(invalidate, collection, metrics)
        End Sub

        Protected Overridable Function GetImageColorMapTable(ByVal tab As ITabItem, ByVal appearanceImage As Object) As System.Drawing.Imaging.ColorMap()
            Return Nothing
        End Function

        ''' <summary>The state a tab draws in, as the provider resolves it.</summary>
        Public Function GetTabItemState(ByVal tab As ITabItem) As TabState
            Dim provider As ITabProvider = Me.TabProvider
            If provider IsNot Nothing Then Return provider.GetTabItemState(tab)
            Dim state As TabState = TabState.Normal
            If tab Is Me.SelectedTabItem Then state = state Or TabState.Selected
            If tab Is Me._hotTrackTabItem Then state = state Or TabState.Hot
            Return state
        End Function

        ''' <summary>The element that shows this manager's tabs (the last one created).</summary>
        Public ReadOnly Property TabGroupElement() As TabGroupUIElement
            Get
                Return Me._tabGroupElement
            End Get
        End Property

        ''' <summary>A new element showing the tab strip, as a child of the parent element.</summary>
        Public Function CreateTabAreaUIElement(ByVal parent As UIElement) As TabGroupUIElement
            Me._tabGroupElement = New TabGroupUIElement(parent, Me)
            Return Me._tabGroupElement
        End Function

        ''' <summary>The size the strip needs: the tab area's.</summary>
        Public Function GetRequiredSize() As Size
            Return Me.TabAreaSize
        End Function

        ''' <summary>The strip's thickness across the tabs.</summary>
        Public Function GetRequiredExtent() As Integer
            Return If(Me.IsVertical, Me.TabAreaSize.Width, Me.TabAreaSize.Height)
        End Function

        ''' <summary>The metrics font changed: the sizes are measured again.</summary>
        Public Sub DirtyFont()
            Me._metricsDirty = True
            If Me._tabGroupElement IsNot Nothing Then Me._tabGroupElement.DirtyChildElements(True)
        End Sub

        ' The tab element reports the mouse here.

        Friend Sub OnTabMouseDown(ByVal element As UIElement, ByVal tab As ITabItem, ByVal e As MouseEventArgs)
            If Not Me.AfterMouseDownTab(element, tab, e) AndAlso e.Button = MouseButtons.Left Then
                Me.TabClick(tab)
            End If
        End Sub

        Friend Sub OnTabDoubleClick(ByVal element As UIElement, ByVal tab As ITabItem)
            Me.DoubleClickTab(element, tab)
        End Sub

        Friend Sub OnTabMouseEnter(ByVal element As UIElement, ByVal tab As ITabItem)
            Me._hotTrackTabItem = tab
            If element IsNot Nothing Then element.Invalidate()
            Me.MouseEnterTab(tab)
            Dim provider As ITabProvider = Me.TabProvider
            If provider IsNot Nothing AndAlso provider.AutoSelect Then Me.AutoSelectTab(tab)
        End Sub

        Friend Sub OnTabMouseLeave(ByVal tab As ITabItem)
            If Me._hotTrackTabItem Is tab Then Me._hotTrackTabItem = Nothing
            Me.MouseLeaveTab(tab)
        End Sub

        ''' <summary>Selects the tab.</summary>
        Protected Overridable Sub TabClick(ByVal tab As ITabItem)
            Me.SelectedTabItem = tab
        End Sub

        Protected Overridable Sub AutoSelectTab(ByVal tab As ITabItem)
            Me.SelectedTabItem = tab
        End Sub

        Protected Overridable Sub DoubleClickTab(ByVal element As UIElement, ByVal tab As ITabItem)
        End Sub

        ''' <summary>True when the mouse down was handled and the tab is not to be clicked.</summary>
        Protected Overridable Function AfterMouseDownTab(ByVal element As UIElement, ByVal tab As ITabItem, ByVal e As MouseEventArgs) As Boolean
            Return False
        End Function

        Protected Overridable Sub MouseEnterTab(ByVal tab As ITabItem)
        End Sub

        Protected Overridable Sub MouseLeaveTab(ByVal tab As ITabItem)
        End Sub

        Protected Overridable Sub MouseHoverTab(ByVal element As UIElement, ByVal tab As ITabItem, ByVal isAllTextRendered As Boolean)
        End Sub
    End Class

End Namespace
