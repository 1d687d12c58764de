#Region "Imports"

Imports System.IO
Imports Infragistics.Win.UltraWinScrollBar

#End Region ' Imports

Namespace Infragistics.Win.UltraWinExplorerBar

    Partial Public Class UltraExplorerBar
        Inherits UltraControlBase

#Region "Member Variables"

        ' The control level element
        '

        ' The scrollbar
        '
        Private _scrollBar As ScrollBarInfo

        ''' <summary>
        ''' This is the vertical offset of the group area and is changed through the ScrollPosition
        ''' setter.
        ''' </summary>
        Private _scrollPosition As Integer

        ' Keeps track of the currently visible groups. We don't keep this in the metrics
        ' because it needs to be kept track of when we're in design mode as well
        '
        Private _visibleGroupsManager As VisibleGroupsManager

        ' Used to track if the metrics need to be regenerated
        Private _visibleItemsVersion As Integer

        ' Remember the value of the scrollbar property before
        ' the animation starts so when it completes we can
        ' set it back to its original value
        '

        ' Points to the embedded editor owner
        '
        Private _editorOwner As EmbeddableEditorOwnerBase

        ' Drag cursors
        Private _dragCursor As Cursor
        Private _dragPlusCursor As Cursor

        ' Drag operation flags
        '

        ' Selection Strategy
        '
        Private _selectionStrategySingle As SelectionStrategySingle

        ' Drag and Drop Related 
        Private _itemDragDropInfo As ItemDragDropInfo
        Private _groupDragDropInfo As GroupDragDropInfo
        Private _dragHoverTimer As Timer
        Private _dragScrollTimer As Timer

        ' Navigation overflow button quick customize menu items images
        '

        ' Scrollbar stuff
        '
        Private _needScrollBar As Boolean

        ''' <summary>
        ''' GetLogicalControlHeight also sets this briefly while it computes the scroll height.
        ''' </summary>
        Private _hasPainted As Boolean

#End Region ' Member Variables

#Region "Properties"

#Region "Internal Properties"

#Region "NeedScrollBar"
        ' Need to determine if we need a scrollbar. We need one if this is
        ' a scrollable style, and if any of the groups have a total height
        ' that is greater than the client area of this control (effectively
        ' larger than the UIElement.Rect element. 
        '
        ' This is used when rendering as well as calculating the size of the
        ' control. If you do not take this into account, then you may 
        ' experience crazy behavior in the scrollbar when it is needed,
        ' but the control is not showing it due to size constraints.
        '
        Friend ReadOnly Property NeedScrollBar() As Boolean
            Get

                Dim canNeedScrollbar As Boolean = Me.CurrentStyleSupportsScrollableGroups

                ' If we are in the styles that do not require or allow
                '  scrollbars, then return false
                '
                If Not canNeedScrollbar Then
                    ' No scroll bar in this style
                    _needScrollBar = False
                    ' The cached field is also cleared here, because ScrollBarWidth reads
                    ' _needScrollBar directly instead of calling this property.
                    Return _needScrollBar
                End If


                ' If the 'always show scrollbar' property is on, return true
                '
                Select Case (Me.Scrollbars)
                    Case ScrollbarStyle.Always
                        ' Because of the lag time from when the sizing border is
                        ' pressed until the resizing of the control (and the 
                        ' appearance of the scroll bar) is complete (due to animation),
                        ' if we're in the first stages of the animation, then test
                        ' to see if the scrollbar is needed or not (but this would only
                        ' apply if the scrollbar setting was not 'always')
                        '
                        If Me.IsAnimationPending AndAlso Me.animationScrollbarsValueOriginal <> ScrollbarStyle.Always Then
                            ' While an animation is pending and the pre-animation setting was not
                            ' Always, Always is treated like Automatic, so the scroll bar appears
                            ' only if group scrolling is really required.
                            _needScrollBar = Me.IsGroupScrollingRequired
                        Else
                            _needScrollBar = True
                        End If
                    Case ScrollbarStyle.Never
                        _needScrollBar = False
                        ' If it is auto, then determine if it is needed
                        '
                    Case ScrollbarStyle.Automatic
                        _needScrollBar = Me.IsGroupScrollingRequired
                    Case Else
                        ' An unknown enum value asserts in debug builds and means no scroll bar in
                        ' release builds.
                        Debug.Assert(False, "unexpected ScollBarStyle")
                        _needScrollBar = False
                End Select

                ' Return the computed value
                '
                Return _needScrollBar
            End Get
        End Property


#End Region ' NeedScrollbar

#Region "QuickCustomizeMenuShowFewerButtonsImage/Showmore"

        Friend ReadOnly Property QuickCustomizeMenuShowFewerButtonsImage() As Image
            Get

                If showFewerButtonsImage Is Nothing Then

                    Dim control As Type = GetType(UltraExplorerBar)
                    Dim stream As Stream = control.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "ShowFewerButtons.ico")
                    ' If the resource is absent, Nothing is returned, and the lookup is repeated
                    ' on every later access.
                    If Not stream Is Nothing Then
                        showFewerButtonsImage = Image.FromStream(stream)
                    End If
                End If

                Return showFewerButtonsImage
            End Get
        End Property

        Friend ReadOnly Property QuickCustomizeMenuShowMoreButtonsImage() As Image
            Get
                If showMoreButtonsImage Is Nothing Then

                    Dim control As Type = GetType(UltraExplorerBar)
                    Dim stream As Stream = control.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "ShowMoreButtons.ico")
                    If Not stream Is Nothing Then
                        showMoreButtonsImage = Image.FromStream(stream)
                    End If
                End If

                Return showMoreButtonsImage
            End Get
        End Property


#End Region ' QuickCustomizeMenuShowFewerButtonsImage/Showmore

#Region "ScrollBar"

        Friend ReadOnly Property ScrollBar() As ScrollBarInfo
            Get

                ' Internal property that returns the embedded
                '  scrollbar.  If we need one then configure it and return
                '  the vertical scrollbar object, otherwise return null.
                '
                Me.ConfigureScrollBar()

                Return _scrollBar
            End Get
        End Property

#End Region ' ScrollBar

#Region "ScrollbarWidth"

        Friend ReadOnly Property ScrollBarWidth() As Integer
            Get
                ' If the scrollbar is necessary, configure it and return
                '  the size, otherwise return 0
                '
                Me.ConfigureScrollBar()

                ' This reads the value cached by the most recent NeedScrollBar evaluation rather
                ' than recomputing it.
                If _needScrollBar Then

                    Return SystemInformation.VerticalScrollBarWidth
                Else
                    Return 0
                End If
            End Get
        End Property

#End Region ' ScrollbarWidth

#Region "ScrollPosition"
        ' Represents the vertical offset of the group area. The scroll position is kept
        ' in a member variable so that it persists even after the control's
        ' UI elements get recreated.
        '
        Friend Property ScrollPosition() As Integer
            Get
                Return _scrollPosition
            End Get
            Set(ByVal value As Integer)
                ' Early out check - don't want to invalidate just because we're
                ' setting the scroll position to the same value as is already 
                ' is assigned. Scrollable groups only apply to the scrollable styles.
                '
                If Me._scrollPosition = value OrElse Not Me.CurrentStyleSupportsScrollableGroups Then
                    Return
                End If

                ' The stored position is whatever VerifyScrollPosition returns, which need not
                ' equal the requested value. The early-out above compares the raw request, so a
                ' request that resolves to the current position still goes through the
                ' invalidation below.
                Dim newScollPosition As Integer = Me.VerifyScrollPosition(value)
                _scrollPosition = newScollPosition

                ' In some cases, as in encapsulation, another class may change the 
                '  scrollbar settings, so if this class is already subscribed, these
                '  setting will be set twice.  Need to allow for this
                '
                If ScrollBar IsNot Nothing Then
                    ' Each access to ScrollBar runs ConfigureScrollBar. Comparing first avoids
                    ' reassigning the scroll bar when it already holds this value, for example
                    ' when the change came from the scroll bar itself.
                    If ScrollBar.Value <> Me._scrollPosition Then
                        ScrollBar.Value = Me._scrollPosition
                    End If
                End If

                ' Child elements are marked dirty so the group layout is rebuilt for the new
                ' offset before repainting.
                Me.ControlUIElement.DirtyChildElements(False)
                ' The control can only be invalidated once its handle exists. The UI element
                ' invalidation below runs either way.
                If MyBase.IsHandleCreated Then
                    Me.Invalidate(True)
                End If
                Me.ControlUIElement.Invalidate(True)


            End Set
        End Property

#End Region ' ScrollPosition

#Region "ShowNavigationOverflowButtonAreaQuickCustomizeMenu()"

        Friend Sub ShowNavigationOverflowButtonAreaQuickCustomizeMenu()

            If Not Me.IsOutlookNavigationPaneStyle Then
                Return
            End If

            Dim pointToShow As Point = MyBase.PointToClient(MousePosition)

            Dim overflowAreaElem As NavigationOverflowButtonAreaUIElement = Me.NavigationOverflowButtonAreaUIElement

            If Not overflowAreaElem Is Nothing Then
                Dim custizeButtonUIElement As NavigationOverflowQuickCustomizeButtonUIElement = TryCast(overflowAreaElem.GetDescendant(GetType(NavigationOverflowQuickCustomizeButtonUIElement)), NavigationOverflowQuickCustomizeButtonUIElement)
                If Not custizeButtonUIElement Is Nothing Then

                    ' The menu is anchored at the right edge and vertical centre of the customize
                    ' button. For example, a Rect at (100, 50) sized 16 by 20 gives (116, 60).
                    ' Without that button, the current mouse position in client coordinates is
                    ' used.
                    pointToShow = New Point(custizeButtonUIElement.Rect.Right, custizeButtonUIElement.Rect.Top + custizeButtonUIElement.Rect.Height \ 2)
                End If
            End If

            Me.NavigationOverflowAreaQuickCustomizeMenu.Show(Me, pointToShow)
        End Sub

#End Region ' ShowNavigationOverflowButtonAreaQuickCustomizeMenu()

#Region "ThemesActive"

        Friend ReadOnly Property ThemesActive() As Boolean
            Get
                ' Also check the supportThemes flag.
                '
                Return Me.SupportThemes AndAlso XPThemes.ThemesSupported AndAlso _
                    XPThemes.IsThemeActive AndAlso XPThemes.AppControlsThemeThemed
            End Get
        End Property

#End Region ' ThemesActive

#Region "VisibleGroups"
        '
        ' Used to keep track of the visible groups in the app. We don't keep this in the metrics
        ' because it needs to be kept track of when we're in design mode as well
        '
        Friend ReadOnly Property VisibleGroups() As GroupArrayList
            Get
                Return Me.VisibleGroupsManager.VisibleGroupsArray
            End Get
        End Property

#End Region ' VisibleGroups


#Region "VisibleGroupsManager"

        Friend ReadOnly Property VisibleGroupsManager() As VisibleGroupsManager
            Get
                If Me._visibleGroupsManager Is Nothing Then Me._visibleGroupsManager = New VisibleGroupsManager(Me)
                Return Me._visibleGroupsManager
            End Get
        End Property

#End Region ' VisibleGroupsManager

#End Region ' Internal Properties

#Region "Properties not yet assigned to a region"

        Friend Property VisibleItemsVersion() As Integer
            Get
                Return _visibleItemsVersion
            End Get
            Set(ByVal value As Integer)
                _visibleItemsVersion = value
            End Set
        End Property


        Friend ReadOnly Property StateButtonCheckStyleResolved() As StateButtonCheckStyle
            Get
                ' An enum value of 0 means no explicit style was set, so the style is resolved
                ' from the control style: ExclusiveWithinGroup for toolbox style and
                ' ExclusiveWithinControl otherwise.
                If CInt(Me.StateButtonCheckStyle) <> 0 Then
                    Return Me.StateButtonCheckStyle
                ElseIf Me.IsToolboxStyle Then
                    Return StateButtonCheckStyle.ExclusiveWithinGroup
                Else
                    Return StateButtonCheckStyle.ExclusiveWithinControl
                End If
            End Get
        End Property


        ''' <summary>
        ''' Returns the embeddable editor owner used by the control, creating it on first use.
        ''' </summary>
        Friend ReadOnly Property EditorOwner() As EmbeddableEditorOwnerBase
            Get
                ' The editor owner is expected to be requested only after the control UI element
                ' exists. It is created once and then reused.
                Debug.Assert(Me._controlUIElement IsNot Nothing)

                If Me._editorOwner Is Nothing Then
                    Me._editorOwner = New UltraExplorerBarEmbeddableEditorOwner(Me)
                End If

                Return Me._editorOwner
            End Get
        End Property


        ''' <summary>
        ''' Returns true if a group is in edit mode
        ''' </summary>
        Friend ReadOnly Property IsGroupInEditMode() As Boolean
            Get
                Return Me.ActiveGroup IsNot Nothing AndAlso Me.ActiveGroup.IsInEditMode
            End Get
        End Property

        ''' <summary>
        ''' Returns true if a item is in edit mode
        ''' </summary>
        Friend ReadOnly Property IsItemInEditMode() As Boolean
            Get
                Return Me.ActiveItem IsNot Nothing AndAlso Me.ActiveItem.IsInEditMode
            End Get
        End Property


        '
        ' Used for dragging
        '
        Friend ReadOnly Property DragCursor() As Cursor
            Get
                If _dragCursor Is Nothing Then
                    ' Always use the control's type to access resources.
                    ' 
                    Dim control As Type = GetType(UltraExplorerBar)
                    Dim stream As Stream = control.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "DRAGMOVE.CUR")
                    ' The cursor is loaded once and cached for the life of the control. The
                    ' resource stream is closed as soon as the cursor has been built.
                    _dragCursor = New Cursor(stream)
                    stream.Close()
                End If
                Return _dragCursor
            End Get
        End Property

        '
        ' Used for dragging to indicate that we should add the object
        '
        Friend ReadOnly Property DragPlusCursor() As Cursor
            Get
                If _dragPlusCursor Is Nothing Then
                    ' Always use the control's type to access resources.
                    ' 
                    Dim control As Type = GetType(UltraExplorerBar)
                    Dim stream As Stream = control.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "DragMovePlus.cur")
                    _dragPlusCursor = New Cursor(stream)
                    stream.Close()
                End If

                Return _dragPlusCursor
            End Get
        End Property

        ' Selection Strategy
        '
        Friend ReadOnly Property SelectionStrategySingle() As SelectionStrategySingle
            Get
                If _selectionStrategySingle Is Nothing Then
                    _selectionStrategySingle = New SelectionStrategySingle(Me)
                End If

                Return _selectionStrategySingle
            End Get
        End Property


#Region "Drag and Drop Related"

        Friend ReadOnly Property ItemDragDropInfo() As ItemDragDropInfo
            Get
                If _itemDragDropInfo Is Nothing Then
                    _itemDragDropInfo = New ItemDragDropInfo()
                End If

                Return _itemDragDropInfo
            End Get
        End Property


        Friend ReadOnly Property GroupDragDropInfo() As GroupDragDropInfo
            Get
                If Me._groupDragDropInfo Is Nothing Then
                    _groupDragDropInfo = New GroupDragDropInfo()
                End If


                Return _groupDragDropInfo
            End Get
        End Property


        Friend ReadOnly Property DragHoverTimer() As Timer
            Get
                If _dragHoverTimer Is Nothing Then
                    _dragHoverTimer = Utilities.CreateTimer()
                    ' The timer is created disabled, and starting it is left to the drag code. The
                    ' Tick handler is attached only once, when the timer is created.
                    _dragHoverTimer.Interval = DRAG_HOVER_TIMER_INTERVAL
                    _dragHoverTimer.Enabled = False
                    AddHandler _dragHoverTimer.Tick, AddressOf Me.OnDragHover
                End If

                Return _dragHoverTimer
            End Get
        End Property


        Friend ReadOnly Property DragScrollTimer() As Timer
            Get
                If _dragScrollTimer Is Nothing Then
                    _dragScrollTimer = Utilities.CreateTimer()
                    ' Like the hover timer, this one starts disabled and is wired to OnDragScroll
                    ' only once, at creation.
                    _dragScrollTimer.Interval = DRAG_SCROLL_TIMER_INTERVAL
                    _dragScrollTimer.Enabled = False
                    AddHandler _dragScrollTimer.Tick, AddressOf Me.OnDragScroll
                End If

                Return _dragScrollTimer
            End Get
        End Property

#End Region ' Drag and Drop Related

        ''' <summary>
        ''' Shows the default context menu if no context menu is set
        ''' </summary>
        Friend ReadOnly Property ShouldDisplayDefaultContextMenu() As Boolean
            Get
                ' The default menu is shown when no ContextMenu is assigned, or when the assigned
                ' one is the placeholder marked by dummyContextMenuIsSet, and only if
                ' ShowDefaultContextMenu is on.
                Return (Me.ContextMenu Is Nothing OrElse _
                    dummyContextMenuIsSet) AndAlso _
                    ShowDefaultContextMenu
            End Get
        End Property

        ''' <summary>
        ''' Whether group or item is being dragged.
        ''' </summary>
        Friend ReadOnly Property IsDragging() As Boolean
            Get

                Return Me.isInDragOperation
            End Get
        End Property

        '
        ' Whether item is being dragged.
        '
        Friend ReadOnly Property IsItemDragging() As Boolean
            Get

                ' The type of objectBeingDragged decides between an item drag and a group drag.
                ' Both properties are False outside a drag operation.
                Return Me.isInDragOperation AndAlso TypeOf Me.objectBeingDragged Is UltraExplorerBarItem
            End Get
        End Property

        '
        ' Whether group is being dragged.
        '
        Friend ReadOnly Property IsGroupDragging() As Boolean
            Get
                Return Me.isInDragOperation AndAlso TypeOf Me.objectBeingDragged Is UltraExplorerBarGroup
            End Get
        End Property

        Friend ReadOnly Property GroupSpacingResolved() As Integer
            Get
                If Me.IsVisualStudio2005ToolboxStyle Then
                    ' The VisualStudio2005 toolbox style always uses 2 pixels, ignoring
                    ' GroupSpacing.
                    Return 2
                End If

                If Me.IsExplorerBarStyle AndAlso Me.IsViewStyleExplorerBar AndAlso Me.UseLargeGroupHeaderImagesResolved Then

                    ' Find the smallest height among the visible headers and
                    ' whether any header is visible at all
                    Dim minHeaderHeight As Integer = Integer.MaxValue
                    Dim visibleGroup As UltraExplorerBarGroup = Nothing
                    Dim hasVisibleHeader As Boolean = False

                    Dim i As Integer
                    For i = 0 To Me.VisibleGroupsManager.VisibleGroups.Count - 1
                        visibleGroup = TryCast(Me.VisibleGroupsManager.VisibleGroups(i), UltraExplorerBarGroup)
                        If visibleGroup.SettingsResolved.HeaderVisible Then
                            minHeaderHeight = Math.Min(minHeaderHeight, visibleGroup.HeaderHeight)
                            hasVisibleHeader = True
                        End If
                    Next

                    Dim largeHeaderImageSize As Integer = 0
                    If hasVisibleHeader Then
                        largeHeaderImageSize = If(Me.UseLargeGroupHeaderImagesResolved, Me.ImageSizeLarge.Height, Me.ImageSizeSmall.Height)
                    End If
                    ' Inside this branch UseLargeGroupHeaderImagesResolved is true, so the large
                    ' image height is always the one used. For example, image height 32, bottom
                    ' padding 2 and smallest header 25 give 32 + 2 - 25 + 1 = 10 pixels. When no
                    ' header is visible, minHeaderHeight stays at Integer.MaxValue and the result
                    ' is hugely negative, so Math.Max falls back to GroupSpacing.
                    Dim resolvedSpacing As Integer = largeHeaderImageSize + Me.Metrics.Header.ImagePadding.Bottom - minHeaderHeight + 1

                    ' We want to use the Max since the first case is auto-resolving
                    Return Math.Max(resolvedSpacing, Me.GroupSpacing)
                Else
                    Return Me.GroupSpacing
                End If

            End Get

        End Property

#End Region ' Properties not yet assigned to a region

#Region "Private Properties"

        ' Does the control contain a control ui element
        '
        Friend ReadOnly Property HasControlUIElementBeenCreated() As Boolean
            Get
                Return Not _controlUIElement Is Nothing
            End Get
        End Property

        '
        ' Used for edit mode
        '
        Friend ReadOnly Property GroupInEditMode() As UltraExplorerBarGroup
            Get
                Return TryCast(objectInEditMode, UltraExplorerBarGroup)
            End Get
        End Property

        '
        ' Used for edit mode
        '
        Friend ReadOnly Property ItemInEditMode() As UltraExplorerBarItem
            Get
                Return TryCast(objectInEditMode, UltraExplorerBarItem)
            End Get
        End Property

        Friend ReadOnly Property HasPainted() As Boolean
            Get
                Return _hasPainted
            End Get
        End Property


        ''' <summary>
        ''' The first activatable group.
        ''' </summary>
        ''' <remarks>Mainly used for keyboard navigation.</remarks>
        Private ReadOnly Property FirstActivateableGroup() As UltraExplorerBarGroup
            Get
                ' With no activateable groups, the result is Nothing.
                If ActivateableGroups.Count > 0 Then
                    Return ActivateableGroups(0)
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The first group or item (whichever comes first) in the control that is currently visible.
        ''' </summary>
        Private ReadOnly Property FirstCurrentlyVisibleGroupOrItem() As Object
            Get
                If Not CurrentStyleSupportsScrollableGroups Then
                    If VisibleGroups.Count > 0 Then
                        Return VisibleGroups(0)
                    End If

                    Return Nothing
                End If

                Dim result As Object = Nothing
                For groupIndex As Integer = 0 To VisibleGroups.Count - 1
                    Dim group As UltraExplorerBarGroup = VisibleGroups(groupIndex)
                    Dim groupElem As UIElement = UltraExplorerBarUtility.GetGroupUIElement(group)
                    If Not groupElem Is Nothing Then

                        ' The group area is looked up again for every group that has a UI element,
                        ' and the result is the same on each pass.
                        Dim groupAreaUIElement As GroupAreaUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)

                        If Not groupAreaUIElement Is Nothing AndAlso group.SettingsResolved.HeaderVisible Then
                            ' A group counts as first visible only when its header is visible and
                            ' its top is not above the group area's top. Otherwise the search goes
                            ' on to that group's items.
                            If groupElem.Rect.Top >= groupAreaUIElement.Rect.Top Then
                                result = group
                                Exit For
                            End If
                        End If

                        ' The guard checks Items.Count, but the loop walks VisibleItems. The first
                        ' item whose top lies inside the group area wins.
                        If result Is Nothing AndAlso group.Items.Count > 0 Then
                            For itemIndex As Integer = 0 To group.VisibleItems.Count - 1
                                Dim item As UltraExplorerBarItem = group.VisibleItems(itemIndex)
                                If Not item.UIElement Is Nothing Then
                                    If item.UIElement.Rect.Top >= groupAreaUIElement.Rect.Top Then
                                        result = item
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        If Not result Is Nothing Then
                            Exit For
                        End If
                    End If
                Next
                Return result
            End Get
        End Property

        Private ReadOnly Property FirstVisibleGroup() As UltraExplorerBarGroup
            Get
                If VisibleGroups.Count > 0 Then
                    Return VisibleGroups(0)
                End If

                Return Nothing
            End Get
        End Property

        Private ReadOnly Property LastActivateableGroup() As UltraExplorerBarGroup
            Get
                If ActivateableGroups.Count > 0 Then
                    Return ActivateableGroups(ActivateableGroups.Count - 1)
                End If

                Return Nothing
            End Get
        End Property

        ' A little more complex than the FirstVisibleGroupOrItem property as we have to look
        '  in both directions.
        '
        Private ReadOnly Property LastCurrentlyVisibleGroupOrItem() As Object
            Get

                If Not CurrentStyleSupportsScrollableGroups Then
                    If VisibleGroups.Count > 0 Then
                        Return VisibleGroups(VisibleGroups.Count - 1)
                    End If

                    Return Nothing
                End If


                Dim result As Object = Nothing
                ' The walk goes from the last visible group backwards. Within each group, items
                ' are checked bottom-up before the header, because the items lie below the header.
                Dim groupAreaUIElement As GroupAreaUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)

                Dim groupIndex As Integer = VisibleGroups.Count - 1
                Do While groupIndex > -1
                    Dim group As UltraExplorerBarGroup = VisibleGroups(groupIndex)
                    Dim groupElem As UIElement = UltraExplorerBarUtility.GetGroupUIElement(group)
                    If Not groupElem Is Nothing Then
                        If group.Items.Count > 0 Then
                            Dim itemIndex As Integer = group.VisibleItems.Count - 1
                            Do While itemIndex > -1
                                Dim item As UltraExplorerBarItem = group.VisibleItems(itemIndex)
                                If Not item.UIElement Is Nothing Then
                                    ' An item qualifies only when its whole bottom edge is within
                                    ' the group area.
                                    If item.UIElement.Rect.Bottom <= groupAreaUIElement.Rect.Bottom Then
                                        result = item
                                        Exit Do
                                    End If
                                End If
                                itemIndex -= 1
                            Loop
                        End If

                        If result Is Nothing AndAlso group.SettingsResolved.HeaderVisible Then
                            Dim groupHeaderElem As UltraExplorerBarGroupHeaderUIElement = TryCast(groupElem.GetDescendant(GetType(UltraExplorerBarGroupHeaderUIElement)), UltraExplorerBarGroupHeaderUIElement)

                            If Not groupAreaUIElement Is Nothing AndAlso Not groupHeaderElem Is Nothing Then
                                If groupHeaderElem.Rect.Bottom <= groupAreaUIElement.Rect.Bottom Then
                                    result = group
                                    Exit Do
                                End If
                            End If
                        End If

                        If Not result Is Nothing Then
                            Exit Do
                        End If

                    End If

                    groupIndex -= 1
                Loop

                Return result
            End Get
        End Property


        Private ReadOnly Property LastVisibleGroup() As UltraExplorerBarGroup
            Get
                If VisibleGroups.Count > 0 Then
                    Return VisibleGroups(VisibleGroups.Count - 1)
                End If

                Return Nothing
            End Get
        End Property

        Private ReadOnly Property NextActivateableGroup() As UltraExplorerBarGroup
            Get
                If Not Me.ActiveGroup Is Nothing Then
                    ' ActiveGroup takes precedence over ActiveItem. There is no wrap-around, so
                    ' the last activateable group yields Nothing.
                    If Me.ActiveGroup.ActivateableIndex < Activateablegroups.Count - 1 Then
                        Return Activateablegroups(Me.ActiveGroup.ActivateableIndex + 1)
                    Else
                        Return Nothing
                    End If
                ElseIf Not Me.ActiveItem Is Nothing AndAlso Not ActiveItem.Group Is Nothing Then
                    ' When the item's group is not activateable, its ActivateableIndex cannot be
                    ' used, so the visible groups after it are scanned for the next activateable
                    ' one.
                    If Not ActiveItem.Group.IsActivateable Then
                        Dim visibleIndex As Integer
                        For visibleIndex = ActiveItem.Group.VisibleIndex + 1 To VisibleGroups.Count - 1
                            If VisibleGroups(visibleIndex).IsActivateable Then
                                Return VisibleGroups(visibleIndex)
                            End If
                        Next
                        Return Nothing
                    End If

                    If Me.ActiveItem.Group.ActivateableIndex < Me.ActivateableGroups.Count - 1 Then
                        Return Me.ActivateableGroups(Me.ActiveItem.Group.ActivateableIndex + 1)
                    End If
                End If

                Return Nothing
            End Get
        End Property

        Private ReadOnly Property NextVisibleGroup() As UltraExplorerBarGroup
            Get
                ' Compare the item's group's visible index instead of the item visible index
                '
                Dim targetGroup As UltraExplorerBarGroup = Nothing

                ' When ActiveGroup is already the last visible group, this condition fails and the
                ' ActiveItem's group is tried instead. At the end of the list the result is
                ' Nothing, with no wrap.
                If Not Me.ActiveGroup Is Nothing AndAlso Me.ActiveGroup.VisibleIndex < VisibleGroups.Count - 1 Then
                    targetGroup = Me.ActiveGroup
                ElseIf Not Me.ActiveItem Is Nothing AndAlso Not Me.ActiveItem.Group Is Nothing AndAlso ActiveItem.Group.VisibleIndex < VisibleGroups.Count - 1 Then
                    targetGroup = ActiveItem.Group
                End If

                If Not targetGroup Is Nothing Then
                    Return VisibleGroups(targetGroup.VisibleIndex + 1)
                End If

                Return Nothing
            End Get
        End Property

        Private ReadOnly Property PreviousActivateableGroup() As UltraExplorerBarGroup
            Get
                If Not Me.ActiveGroup Is Nothing Then
                    If Me.ActiveGroup.ActivateableIndex > 0 Then
                        Return ActivateableGroups(Me.ActiveGroup.ActivateableIndex - 1)
                    Else
                        Return Nothing
                    End If
                ElseIf Not ActiveItem Is Nothing AndAlso Not ActiveItem.Group Is Nothing Then
                    ' This is the backward counterpart of the scan in NextActivateableGroup. It is
                    ' used only when the item's own group is not activateable.
                    If Not ActiveItem.Group.IsActivateable Then
                        For visibleIndex As Integer = ActiveItem.Group.VisibleIndex - 1 To 0 Step -1
                            If VisibleGroups(visibleIndex).IsActivateable Then
                                Return VisibleGroups(visibleIndex)
                            End If
                        Next
                        Return Nothing
                    End If

                    If Me.ActiveItem.Group.ActivateableIndex > 0 Then
                        Return Me.ActivateableGroups(Me.ActiveItem.Group.ActivateableIndex - 1)
                    End If
                End If

                Return Nothing
            End Get
        End Property

        Private ReadOnly Property PreviousVisibleGroup() As UltraExplorerBarGroup
            Get
                Dim targetGroup As UltraExplorerBarGroup = Nothing

                ' This mirrors NextVisibleGroup: the first visible group yields Nothing, and the
                ' ActiveItem's group is the fallback.
                If Not Me.ActiveGroup Is Nothing AndAlso Me.ActiveGroup.VisibleIndex > 0 Then
                    targetGroup = Me.ActiveGroup
                ElseIf Not ActiveItem Is Nothing AndAlso Not ActiveItem.Group Is Nothing AndAlso ActiveItem.Group.VisibleIndex > 0 Then
                    targetGroup = ActiveItem.Group
                End If

                If Not targetGroup Is Nothing Then
                    Return VisibleGroups(targetGroup.VisibleIndex - 1)
                End If

                Return Nothing
            End Get
        End Property

        ' Easier than checking the VisibleGroups collection, and since this one is in the metrics,
        ' it is guaranteed to not be out of sync
        '
        Private ReadOnly Property TotalGroupsThatAllowHiding() As Integer
            Get
                ' Every group in Groups is counted, including hidden ones, whenever its resolved
                ' settings allow hiding.
                Dim result As Integer = 0

                Dim groupEntry As UltraExplorerBarGroup
                Dim groupIndex As Integer
                For groupIndex = 0 To Me.Groups.Count - 1
                    groupEntry = Me.Groups(groupIndex)
                    If groupEntry.SettingsResolved.NavigationAllowHide Then result += 1
                Next

                Return result
            End Get
        End Property

#End Region 'Private Properties

#End Region ' Properties

#Region "Methods"

#Region "Public Methods"

#Region "DisplayNavigationPaneOptionsDialog()"

        Public Sub DisplayNavigationPaneOptionsDialog()

            If Not Me.IsOutlookNavigationPaneStyle Then
                Return
            End If

            Dim form As NavigationPaneOptionsDialog = New NavigationPaneOptionsDialog(Me)

            Dim wasCancelled As Boolean = False

            ' The event args carry the dialog, so a handler can inspect or adjust it, or set
            ' Cancel to stop it being shown.
            Dim e As CancelableNavigationOptionsDialogDisplayingEventArgs = New CancelableNavigationOptionsDialogDisplayingEventArgs(form, wasCancelled)

            Me.FireEvent(UltraExplorerBarEventIds.NavigationOptionsDialogDisplaying, _
                e)

            If Not e.Cancel Then
                form.ShowDialog(Me)
            End If

            ' The dialog is disposed whether or not it was shown.
            form.Dispose()
        End Sub


#End Region ' DisplayNavigationPaneOptionsDialog()

#Region "GetItemByKey"

        Public Function GetItemByKey(ByVal key As String) As UltraExplorerBarItem
            Dim group As UltraExplorerBarGroup
            Dim item As UltraExplorerBarItem

            For Each group In Me.Groups
                For Each item In group.Items
                    ' The first match wins, taking groups in order and then items within each
                    ' group.
                    If item.Key = key Then
                        Return item
                    End If
                Next
            Next

            Return Nothing
        End Function

#End Region ' GetItemByKey


#Region "GetItemsByKey"

        Public Function GetItemsByKey(ByVal key As String) As UltraExplorerBarItem()
            ' The starting capacity is a guess of five matches per group, and the list grows
            ' beyond that if needed.
            Dim resultList As ArrayList = New ArrayList(Me.Groups.Count * 5)

            Dim group As UltraExplorerBarGroup
            Dim item As UltraExplorerBarItem

            For Each group In Me.Groups
                For Each item In group.Items

                    If item.Key = key Then
                        resultList.Add(item)
                    End If
                Next
            Next

            ' When nothing matches, Nothing is returned instead of an empty array, so callers must
            ' check for it.
            If resultList.Count > 0 Then
                resultList.TrimToSize()
                Return TryCast(resultList.ToArray(GetType(UltraExplorerBarItem)), UltraExplorerBarItem())
            End If

            Return Nothing
        End Function

#End Region 'GetItemsByKey

#Region "GetLogicalControlHeight()"
        ' Returns the pseudo height of the control based on the 
        '  size of the groups that are expanded, and all the Items
        Public Function GetLogicalControlHeight() As Integer

            Dim totalHeight As Integer = Me.Height

            ' If the groups are expandable, then ask the metrics
            ' to calculate the height it needs based on which of the 
            ' children are expanded
            '
            If Me.CurrentStyleSupportsExpandableGroups Then
                ' There is a bug in some display environments with smaller screen
                '  resolutions.  If you ask for a scrollheight when the window is
                '  not very large, the scroll height grows by one pixel each time
                '  it displays and you hide it.  So, if the control has not painted
                '  yet, temporarily set the 'HasPainted' flag while the scroll height
                '  is computed and reset it afterwards.
                If Me.HasPainted Then

                    ' The margins are added on top of the groups' scroll height. For example,
                    ' ScrollHeight 300 with top and bottom margins of 4 gives 308, and a
                    ' VisualStudio2005 view style then adds 4 for 312.
                    totalHeight = Me.VisibleGroupsManager.ScrollHeight + Me.MarginsResolved.Top + Me.MarginsResolved.Bottom
                Else

                    ' The flag is set to True only for the duration of the ScrollHeight call and
                    ' then reset, so other code that checks HasPainted still sees the control as
                    ' unpainted.
                    _hasPainted = True
                    totalHeight = Me.VisibleGroupsManager.ScrollHeight + Me.MarginsResolved.Top + Me.MarginsResolved.Bottom
                    _hasPainted = False
                End If


                ' Each view style gets a fixed pixel allowance: 4 for VisualStudio2005, Office2000
                ' and Office2003, 2 for XP, and none for the others.
                If Me.IsViewStyleVisualStudio2005 OrElse Me.IsViewStyleOffice2000 OrElse Me.IsViewStyleOffice2003 Then
                    totalHeight += 4
                ElseIf Me.IsViewStyleXP Then
                    totalHeight += 2
                End If

            Else
                ' In the OutlookNavigationPane Style, only the selected group
                '  is shown, so asking it for the ItemScrollHeight will include
                '  the group header, and group margins if any.  In the 
                '  OutlookNavigationPane Style, we only want the items
                totalHeight = ((Me.Height - Me.SelectedGroup.ItemAreaHeight) + Me.SelectedGroup.ItemAreaScrollHeight)

                ' Height minus ItemAreaHeight is the space taken by everything except the item
                ' area, and the items' full scroll height is added back to it. For example, Height
                ' 400, ItemAreaHeight 250 and ItemAreaScrollHeight 600 give 750, and a SmallImages
                ' or LargeImages style adds 1 to make 751. This branch needs a non-null
                ' SelectedGroup.
                If Me.SelectedGroup.SettingsResolved.Style = GroupStyle.SmallImages OrElse Me.SelectedGroup.SettingsResolved.Style = GroupStyle.LargeImages Then
                    totalHeight += 1
                End If
            End If

            Return totalHeight

        End Function

#End Region ' GetLogicalControlHeight

#Region "GroupFromPoint"

        Public Function GroupFromPoint(ByVal x As Integer, ByVal y As Integer) As UltraExplorerBarGroup
            Return GroupFromPoint(New Point(x, y))
        End Function


        Public Function GroupFromPoint(ByVal point As Point) As UltraExplorerBarGroup
            ' The point is in control client coordinates. A point outside the control's element
            ' returns Nothing without searching.
            If Me.UIElement Is Nothing OrElse Not Me.UIElement.Rect.Contains(point) Then
                Return Nothing
            End If

            Dim groupAreaUIElement As GroupAreaUIElement = TryCast(Me.UIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)
            If groupAreaUIElement Is Nothing Then
                Return Nothing
            End If
            Dim groupUIElement As GroupUIElement = groupAreaUIElement.GetGroupUIElementAtPoint(point)

            If groupUIElement Is Nothing Then
                Return Nothing
            End If

            Return groupUIElement.Group
        End Function

#End Region ' GroupFromPoint


#Region "ItemFromPoint"

        Public Function ItemFromPoint(ByVal x As Integer, _
          ByVal y As Integer) As UltraExplorerBarItem
            Return ItemFromPoint(New Point(x, y))
        End Function

        Public Function ItemFromPoint(ByVal point As Point) As UltraExplorerBarItem

            If Me.UIElement Is Nothing OrElse Not Me.UIElement.Rect.Contains(point) Then
                Return Nothing
            End If

            ' The search is narrowed to one group first, so only that group's item area is
            ' hit-tested.
            Dim groupContainingElement As UltraExplorerBarGroup = Me.GroupFromPoint(point)
            If groupContainingElement Is Nothing Then
                Return Nothing
            End If

            Dim groupUIElement As UIElement = UltraExplorerBarUtility.GetGroupUIElement(groupContainingElement)

            If groupUIElement Is Nothing Then
                Return Nothing
            End If

            Dim itemAreaInnerUIElement As ItemAreaInnerUIElement = Nothing
            itemAreaInnerUIElement = TryCast(groupUIElement.GetDescendant(GetType(ItemAreaInnerUIElement)), ItemAreaInnerUIElement)

            If itemAreaInnerUIElement Is Nothing Then
                Return Nothing
            End If


            Dim itemUIElement As ItemUIElementBase = itemAreaInnerUIElement.GetItemUIElementAtPoint(point)

            If itemUIElement Is Nothing Then
                Return Nothing
            End If

            Return itemUIElement.Item
        End Function

#End Region ' ItemFromPoint

#Region "LoadFromBinary"

        Public Sub LoadFromBinary(ByVal stream As Stream)

            ' True selects the binary format, while the XML overloads pass False.
            Me.LoadHelper(stream, True)

        End Sub

        Public Sub LoadFromBinary(ByVal filename As String)

            ' The file is opened read-only and closed in the Finally block even if loading throws.
            ' The Stream overloads leave closing to the caller.
            Dim stream As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read)

            Try
                Me.LoadHelper(stream, True)
            Finally
                stream.Close()
            End Try

        End Sub

#End Region ' LoadFromBinary

#Region "LoadFromXml"

        Public Sub LoadFromXml(ByVal stream As Stream)

            Me.LoadHelper(stream, False)

        End Sub

        Public Sub LoadFromXml(ByVal filename As String)

            Dim stream As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read)

            Try
                Me.LoadHelper(stream, False)
            Finally
                stream.Close()
            End Try

        End Sub

#End Region ' LoadFromXml

#Region "PerformAction"

        Public Overridable Function PerformAction(ByVal actionCode As UltraExplorerBarAction) As Boolean
            ' Both flags of PerformKeyAction are passed as False, and its result is returned
            ' unchanged.
            Return PerformKeyAction(actionCode, _
                False, _
                False)
        End Function

#End Region ' PerformAction

#End Region ' Public Methods

#End Region ' Methods

    End Class 'UltraExplorerBar


End Namespace 'Infragistics.Win.UltraWinExplorerBar
