' Holds the tabbed MDI manager's public and internal properties, plus its public methods for
' moving tabs between groups, finding tabs and groups, and loading or saving the layout. Most
' property setters do the same steps in order: return early if the value is unchanged, check enum
' values, store the field, refresh whatever depends on it, then raise NotifyPropChange with the
' matching TabbedMdiPropertyIds value. Collections, delegates, bitmaps, the context menu and
' helper objects are created on first access and cached in fields, so the same instance is reused
' after that. Each MoveToNewGroup and MoveToGroup overload works out a target group, position and
' orientation, then calls a worker overload that checks its guards and hands off to
' AddTabToTabGroup, SplitTabGroup or MoveTab. Point lookups turn a screen point into MDI client
' and parent-form coordinates, then walk the nested tab group tree.
#Region "Imports"

Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Shared
Imports System
Imports System.Collections

Imports System.Resources
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Win.Drawing
Imports Infragistics.Win.UltraWinTabbedMdi.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Collections.Specialized

Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinTabs.Serialization


#End Region 'Imports

Namespace Infragistics.Win.UltraWinTabbedMdi

    Partial Public Class UltraTabbedMdiManager
        Inherits UltraComponentControlManagerBase
        Implements ITabbedMdiManager, IImageListProvider, ISupportInitialize, IUltraLicensedComponent

#Region "Designer-Only Methods"

#Region "ResetSplitterAppearance"

        ''' <summary>
        ''' Does nothing, and raises no notification, when no splitter appearance exists yet.
        ''' Otherwise it resets the holder and then reports a SplitterAppearance change, so
        ''' listeners see the reset values.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSplitterAppearance()
            If Me.HasSplitterAppearance Then
                Me.splitterAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.SplitterAppearance)
            End If
        End Sub

#End Region 'ResetSplitterAppearance

#End Region 'Designer-Only Methods

#Region "Properties"

#Region "MdiParent"

        ''' <summary>
        ''' The setter's order matters. It first returns if the same form is assigned again. It
        ''' checks the new form while the old one is still attached, keeps a reference to the old
        ''' MdiClient, unhooks the old parent, stores and hooks the new one, and finally rearranges
        ''' the windows left in the old client.
        ''' </summary>
        <DefaultValue(CType(Nothing, String))> _
        <Browsable(False)> _
        Public Property MdiParent() As System.Windows.Forms.Form
            Get
                Return Me._mdiParent
            End Get
            Set(ByVal value As System.Windows.Forms.Form)
                If Me._mdiParent Is value Then
                    Return
                End If

                ' Runs before any field changes, so this check sees the manager still attached to
                ' the current parent.
                Me.EnsureOnlyOneTabbedMdiManager(value)

                ' Read before unhooking, because mdiClient is the manager's current client field
                ' and HookMdiParent below works with the new parent. This local is what still
                ' reaches the previous client for the cascade step.
                Dim oldMdiClient As System.Windows.Forms.MdiClient = Me.mdiClient
                Me.UnhookMdiParent()

                Me._mdiParent = value

                ' Hooking happens only after _mdiParent holds the new form, so the hook code works
                ' against the new parent and not the old one.
                Me.HookMdiParent()

                ' Start in cascade mode for whatever fun it's worth
                If oldMdiClient IsNot Nothing AndAlso Me.Enabled = True _
                    AndAlso oldMdiClient.Disposing = False AndAlso oldMdiClient.IsDisposed = False Then

                    ' Skipped when there was no previous client, when the manager is disabled, or
                    ' when that client is being or has been disposed. Calling LayoutMdi on a
                    ' disposed control is not usable.
                    oldMdiClient.LayoutMdi(MdiLayout.Cascade)
                End If
            End Set
        End Property ' MdiParent()


#End Region

#Region "HiddenTabs"

        ''' <summary>
        ''' Created on first read. At that point its SubObjectPropChanged event is wired to the
        ''' shared SubObjectPropChangeHandler, so changes inside the collection come back to the
        ''' manager. The wiring happens once, because creation happens only while the field is
        ''' Nothing.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HiddenTabs() As HiddenMdiTabsCollection
            Get
                If Me._hiddenTabs Is Nothing Then
                    Me._hiddenTabs = New HiddenMdiTabsCollection
                    AddHandler Me._hiddenTabs.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._hiddenTabs
            End Get
        End Property ' HiddenTabs()

#Region "HasHiddenTabs"

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasHiddenTabs() As Boolean
            Get
                ' Reads the field, not the HiddenTabs property, so the check never creates the
                ' collection. A collection that was never created and an empty one both give
                ' False.
                Return Me._hiddenTabs IsNot Nothing AndAlso Me._hiddenTabs.Count > 0
            End Get
        End Property ' HasHiddenTabs

#End Region

#End Region

#Region "CanCreateNewGroup"

        <BrowsableAttribute(False)> _
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CanCreateNewGroup() As Boolean
            Get
                ' A MaxTabGroups of 0 means no limit. Otherwise only groups that actually hold
                ' tabs count toward the limit, nested groups included, and empty groups are
                ' ignored. For example, with MaxTabGroups 3 and two groups holding tabs the result
                ' is True, and with three it is False.
                Return Me.MaxTabGroups = 0 OrElse Me.TabGroupsWithTabsCount < Me.MaxTabGroups
            End Get
        End Property ' CanCreateNewGroup

#End Region 'CanCreateNewGroup

#Region "IsDragging"

        <BrowsableAttribute(False)> _
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsDragging() As Boolean
            Get
                ' Returns False without walking the tree when no groups exist.
                If Me.HasTabGroups = False Then
                    Return False
                End If

                For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)
                    ' Groups without a tab manager are skipped, so only groups that have one can
                    ' report a drag. The first one dragging ends the search. This asks the tab
                    ' managers, while IsDraggingInternal reads the manager's own isDraggingTab
                    ' flag.
                    If tabGroup.HasTabManager AndAlso tabGroup.TabManager.IsDragging Then
                        Return True
                    End If
                Next tabGroup

                Return False
            End Get
        End Property ' IsDragging

#End Region 'IsDragging

#Region "BorderStyle"

        <DefaultValue(MdiClientBorderStyle.Solid)> _
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraTabbedMdiManager_P_BorderStyle")> _
        Public Property BorderStyle() As MdiClientBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal value As MdiClientBorderStyle)
                ' The equality check runs before the enum check, so assigning the current value
                ' again never throws.
                If Me._borderStyle = value Then
                    Return
                End If

                ' Rejects numbers that are not members of the enum. For example, CType(99,
                ' MdiClientBorderStyle) throws InvalidEnumArgumentException carrying 99, and the
                ' stored style stays as it was.
                If Not System.Enum.IsDefined(GetType(MdiClientBorderStyle), value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(value), GetType(MdiClientBorderStyle))
                End If

                Me._borderStyle = value
                ' Applies the new style before raising the change notification, so listeners see
                ' it in effect.
                Me.UpdateBorderStyle()

                NotifyPropChange(TabbedMdiPropertyIds.BorderStyle)

            End Set
        End Property

#End Region

#Region "BorderColor - SerializeOnChanged"

        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraTabbedMdiManager_P_BorderColor")> _
        Public Property BorderColor() As Color
            Get
                Return Me._borderColor
            End Get
            Set(ByVal value As Color)
                ' Color equality compares more than the visible color, so a named color and an
                ' equal ARGB value can compare unequal and still take the update path.
                If Me._borderColor = value Then
                    Return
                End If

                Me._borderColor = value

                ' The field is always updated. A live border refresh is requested only while the
                ' client subclasser exists and is active.
                If Me.IsMdiClientSubclassed Then
                    Me.mdiClientSubclasser.BorderColorChanged()
                End If

                NotifyPropChange(TabbedMdiPropertyIds.BorderColor)
            End Set
        End Property

        ''' <summary>
        ''' Color.Empty is the "not set" value, so the designer writes BorderColor only when a real
        ''' color is assigned.
        ''' </summary>
        Protected Function ShouldSerializeBorderColor() As Boolean
            Return Me.BorderColor <> Color.Empty
        End Function

        Public Sub ResetBorderColor()
            ' Goes through the property setter, so the subclasser refresh and the change
            ' notification run just as for any other assignment.
            Me.BorderColor = Color.Empty
        End Sub

#End Region 'BorderColor

#Region "ViewStyle - SerializeOnChanged"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraTabbedMdiManager_P_ViewStyle")> _
        Public Property ViewStyle() As ViewStyle
            Get
                Return Me._viewStyle
            End Get
            Set(ByVal value As ViewStyle)
                ' Returns before validating, so reassigning the current style is a no-op even for
                ' callers passing an unchecked value.
                If value = Me._viewStyle Then
                    Return
                End If

                If Not System.Enum.IsDefined(GetType(ViewStyle), value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(value), GetType(ViewStyle))
                End If

                Me._viewStyle = value

                ' A view style change affects every metric of the tab managers, so each group is
                ' marked with AllMetrics before the controls are invalidated to repaint. MSColors
                ' and TabContextMenu also read this property, so their results follow the new
                ' style.
                Me.DirtyTabGroups(MdiTabGroup.TabManagerChangeType.AllMetrics)
                Me.InvalidateControls()
                NotifyPropChange(TabbedMdiPropertyIds.ViewStyle)
            End Set
        End Property
        ''' <summary>
        ''' Standard is the default, so the designer writes ViewStyle only when it differs from
        ''' Standard.
        ''' </summary>
        Protected Function ShouldSerializeViewStyle() As Boolean
            Return Me._viewStyle <> Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Standard
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetViewStyle()
            ' Assigns through the setter, so the groups are re-measured and the change is reported
            ' just as for a normal assignment.
            Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Standard
        End Sub
#End Region 'ViewStyle

#End Region 'Properties

#Region "Internal Properties"

#Region "SubObjectPropChangeHandler"

        ' The default event handler for prop change notifications    
        '
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                ' One delegate aimed at OnSubObjectPropChanged is created and cached. Every
                ' collection wired through this property, such as HiddenTabs, shares that one
                ' handler instance.
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf OnSubObjectPropChanged)
                End If

                Return Me._subObjectPropChangeHandler
            End Get
        End Property

#End Region 'SubObjectPropChangeHandler

#Region "Properties Implementing ITabbedMDiManager"

#Region "ActiveTabGroup"

        Friend ReadOnly Property ActiveTabGroup() As MdiTabGroup Implements ITabbedMdiManager.ActiveTabGroup
            Get

                ' Without an MDI parent there can be no active child, so this returns Nothing
                ' before asking for ActiveTab.
                If Me.MdiParent Is Nothing Then
                    Return Nothing
                End If

                ' Return the active tab's group rather than the hosting control's group.
                Dim mdiTab As MdiTab = Me.ActiveTab
                If mdiTab Is Nothing Then
                    Return Nothing
                End If
                Return mdiTab.TabGroup
            End Get
        End Property ' ActiveTabGroup

#End Region

#Region "PreviousActiveTabGroup"

        Friend ReadOnly Property PreviousActiveTabGroup() As MdiTabGroup Implements ITabbedMdiManager.PreviousActiveTabGroup

            Get
                ' A remembered group goes stale when it loses its manager or when its Index falls
                ' below zero after it leaves its collection. The stale reference is cleared here,
                ' on read, and the clearing stays, so callers get only a group that is still
                ' attached, or Nothing.
                If Me.lastActiveTabGroup IsNot Nothing Then
                    If Me.lastActiveTabGroup.Manager Is Nothing OrElse _
                        Me.lastActiveTabGroup.Index < 0 Then
                        Me.lastActiveTabGroup = Nothing
                    End If
                End If

                Return Me.lastActiveTabGroup
            End Get

        End Property ' PreviousActiveTabGroup

#End Region 'PreviousActiveTabGroup

#Region "IsInitializing"

        Friend ReadOnly Property IsInitializing() As Boolean Implements ITabbedMdiManager.IsInitializing
            Get
                ' Reports the _isInitializing field as is; this property never sets it.
                Return Me._isInitializing
            End Get
        End Property

#End Region 'IsInitializing

#Region "IsDisposing"

        Friend ReadOnly Property IsDisposing() As Boolean Implements ITabbedMdiManager.IsDisposing
            Get
                ' Reports the _isDisposing field as is; this property never sets it.
                Return Me._isDisposing
            End Get
        End Property

#End Region 'IsDisposing

#End Region 'Properties Implementing ITabbedMDiManager

#Region "SubclasserActivatingMdiChild"

        ''' <summary>
        ''' A plain flag with no side effects. Code elsewhere reads and writes it around activating
        ''' child forms through the subclasser.
        ''' </summary>
        Friend Property SubclasserActivatingMdiChild() As Boolean
            Get
                Return Me.isSubclasserActivatingMdiChild
            End Get
            Set(ByVal value As Boolean)
                Me.isSubclasserActivatingMdiChild = value
            End Set
        End Property

#End Region 'SubclasserActivatingMdiChild

#Region "MdiClientLocation"

        Friend ReadOnly Property MdiClientLocation() As Point
            Get
                ' Without a client the result is Point.Empty, which callers cannot tell apart from
                ' a real location at the origin.
                If Me.mdiClient Is Nothing Then
                    Return Point.Empty
                End If

                Dim clientLocation As Point = Me.mdiClient.Location

                ' Starts from Location, which is the client window's outer corner in parent
                ' coordinates. When both handles exist, that corner goes to screen space and then
                ' into the client's own coordinates. A non-zero result is how far the client area
                ' is inset from the outer corner, and subtracting it gives the client area's
                ' position. For example, Location (10,20) with a 2-pixel inset gives PointToClient
                ' (-2,-2), and the result is (12,22).
                If Me.mdiClient.IsHandleCreated AndAlso _
                   Me.MdiParent IsNot Nothing AndAlso _
                   Me.MdiParent.IsHandleCreated Then
                    Dim ptScreen As Point = Me.mdiClient.Location
                    ptScreen = Me.MdiParent.PointToScreen(ptScreen)

                    Dim ptClient As Point = Me.mdiClient.PointToClient(ptScreen)

                    If ptClient.IsEmpty = False Then
                        clientLocation.Offset(-ptClient.X, -ptClient.Y)
                    End If
                End If

                Return clientLocation
            End Get
        End Property

#End Region 'MdiClientLocation

#Region "CommonMdiClientExtent"

        Friend ReadOnly Property CommonMdiClientExtent() As Integer Implements ITabbedMdiManager.CommonMdiClientExtent

            Get
                ' This is the complement of AvailableMdiClientExtent. For a client size of
                ' 800x600, Vertical orientation gives 600 here and 800 there, and Horizontal gives
                ' 800 here and 600 there.
                If Me.Orientation = System.Windows.Forms.Orientation.Vertical Then
                    Return Me.MdiClientSize.Height
                Else
                    Return Me.MdiClientSize.Width
                End If
            End Get

        End Property ' CommonMdiClientExtent

#End Region 'CommonMdiClientExtent

#Region "TabGroupManager"

        Friend ReadOnly Property TabGroupManager() As TabGroupInfoManager
            Get
                If Me._tabGroupManager Is Nothing Then
                    ' Created once, with this manager as its owner. TabGroupFromPoint relies on it
                    ' to get each group's area.
                    Me._tabGroupManager = New TabGroupInfoManager(Me)
                End If

                Return Me._tabGroupManager
            End Get
        End Property ' TabGroupManager

#End Region 'TabGroupManager

#Region "MdiClientSize"

        Private ReadOnly Property MdiClientSize() As Size
            Get
                ' With no client, Size.Empty makes every derived extent zero.
                If Me.mdiClient Is Nothing Then
                    Return Size.Empty
                End If

                ' While the parent form is minimized, layout code gets the stored
                ' lastMdiClientSize and not the client's current size. That keeps the extents
                ' computed from this, and the group sizes derived from them, as they were before
                ' minimizing.
                If Me.MdiParent IsNot Nothing AndAlso Me.MdiParent.WindowState = FormWindowState.Minimized Then
                    Return Me.lastMdiClientSize
                End If

                Return Me.mdiClient.ClientSize
            End Get
        End Property ' MdiClientSize

#End Region 'MdiClientSize

#Region "MdiClientScreenRect"

        Friend ReadOnly Property MdiClientScreenRect() As Rectangle
            Get
                ' The conversion is attempted only once the client handle exists. Before that, or
                ' with no client, callers get Rectangle.Empty, which contains no point.
                If Me.mdiClient Is Nothing OrElse _
                    Not Me.mdiClient.IsHandleCreated Then

                    Return Rectangle.Empty
                End If

                ' ClientRectangle starts at (0,0) in the client's own coordinates, so the screen
                ' rectangle excludes the client's border.
                Dim clientRect As Rectangle = Me.mdiClient.ClientRectangle
                Dim screenRect As Rectangle = Me.mdiClient.RectangleToScreen(clientRect)

                Return screenRect
            End Get

        End Property ' MdiClientScreenRect

#End Region 'MdiClientScreenRect

#Region "AllowSelectedTabActivation"
        Friend ReadOnly Property AllowSelectedTabActivation() As Boolean Implements ITabbedMdiManager.AllowSelectedTabActivation
            Get
                ' False only while ensuringTabIsSelected is set. That lets the tab managers select
                ' a tab without also activating its form during that step.
                Return Not Me.ensuringTabIsSelected
            End Get
        End Property
#End Region 'AllowSelectedTabActivation

#Region "IsDesignMode"

        Friend ReadOnly Property IsDesignMode() As Boolean Implements ITabbedMdiManager.IsDesignMode
            Get
                Return MyBase.DesignMode
            End Get
        End Property

#End Region ' IsDesignMode

#Region "MSColors"

        Friend ReadOnly Property MSColors() As MicrosoftColorTable Implements ITabbedMdiManager.MSColors
            Get
                ' A custom color table set at library level takes priority over every view style.
                ' After that only two styles map to a table, so Standard and any other style
                ' return Nothing, and callers must handle that.
                If (MicrosoftColorTable.CustomColorTable IsNot Nothing) Then
                    Return MicrosoftColorTable.CustomColorTable
                End If

                If (Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Office2003) Then
                    Return Office2003ColorTable.Colors
                End If

                If (Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.VisualStudio2005) Then
                    Return VisualStudio2005ColorTable.Colors
                End If

                Return Nothing
            End Get
        End Property ' MSColors

#End Region 'MSColors

#Region "ThemesActive"

        Friend ReadOnly Property ThemesActive() As Boolean
            Get
                ' All four conditions must hold, checked from left to right, so the theme queries
                ' are not evaluated when SupportThemes is False.
                Return Me.SupportThemes AndAlso XPThemes.ThemesSupported AndAlso XPThemes.IsThemeActive AndAlso XPThemes.AppControlsThemeThemed
            End Get

        End Property 'ThemesActive

#End Region 'ThemesActive

#End Region 'Internal Properties

#Region "Private Properties"

#Region "HasNestedTabGroups"

        Friend ReadOnly Property HasNestedTabGroups() As Boolean
            Get
                ' Looks only one level down. It is True as soon as any root group contains child
                ' groups, and False when there are no groups at all.
                If Me.HasTabGroups Then
                    For Each tabGroup As MdiTabGroup In Me.TabGroups
                        If tabGroup.HasTabGroups Then
                            Return True
                        End If
                    Next tabGroup
                End If
                Return False
            End Get
        End Property ' HasNestedTabGroups

#End Region 'HasNestedTabGroups

#Region "CanCreateHorizontalGroup"

        Friend ReadOnly Property CanCreateHorizontalGroup() As Boolean
            Get
                ' No group of any orientation can be added once the tab group limit is reached.
                If Not Me.CanCreateNewGroup Then
                    Return False
                End If
                ' With nested groups allowed and more than one root group, a new group can be
                ' nested in either direction, so the orientation rules below are bypassed.
                ' Otherwise horizontal groups must be allowed, and either the layout is already
                ' Horizontal or there is at most one group, whose layout can still change. For
                ' example, two groups in a Vertical layout with nesting off gives False.
                If Me.AllowNestedTabGroupsResolved AndAlso Me.TabGroups.Count > 1 Then
                    Return True
                Else
                    Return Me.AllowHorizontalTabGroups AndAlso ((Me.Orientation = System.Windows.Forms.Orientation.Horizontal) OrElse (Me.TabGroups.Count <= 1))
                End If
            End Get
        End Property

#End Region 'CanCreateHorizontalGroup

#Region "CanCreateRootHorizontalGroup"

        Friend ReadOnly Property CanCreateRootHorizontalGroup() As Boolean
            Get
                ' Adds the root-level rule on top of CanCreateHorizontalGroup. This matters when
                ' nesting lets the inner check return True without testing
                ' AllowHorizontalTabGroups or the manager's Orientation.
                Return Me.CanCreateHorizontalGroup AndAlso (Me.AllowHorizontalTabGroups OrElse Me.Orientation = System.Windows.Forms.Orientation.Horizontal)
            End Get
        End Property

#End Region 'CanCreateRootHorizontalGroup

#Region "CanCreateVerticalGroup"

        Friend ReadOnly Property CanCreateVerticalGroup() As Boolean
            Get
                ' Mirrors CanCreateHorizontalGroup with the directions swapped. It is blocked at
                ' the group limit, free with nesting and more than one group, and otherwise needs
                ' AllowVerticalTabGroups plus a Vertical layout or at most one group.
                If Not Me.CanCreateNewGroup Then
                    Return False
                End If
                If Me.AllowNestedTabGroupsResolved AndAlso Me.TabGroups.Count > 1 Then
                    Return True
                Else
                    Return Me.AllowVerticalTabGroups AndAlso (Me.Orientation = System.Windows.Forms.Orientation.Vertical OrElse Me.TabGroups.Count <= 1)
                End If
            End Get
        End Property ' CanCreateVerticalGroup

#End Region 'CanCreateVerticalGroup

#Region "CanCreateRootVerticalGroup"

        Friend ReadOnly Property CanCreateRootVerticalGroup() As Boolean
            Get
                ' As with the horizontal version, this extra test limits new root-level groups
                ' when nesting would otherwise allow any direction.
                Return Me.CanCreateVerticalGroup AndAlso (Me.AllowVerticalTabGroups OrElse Me.Orientation = System.Windows.Forms.Orientation.Vertical)
            End Get
        End Property

#End Region 'CanCreateRootVerticalGroup

#Region "MaximizedTabGroup"

        Friend ReadOnly Property MaximizedTabGroup() As MdiTabGroup
            Get
                ' Returns the stored field as is, and Nothing when no group is recorded as
                ' maximized.
                Return Me._maximizedTabGroup
            End Get
        End Property

#End Region 'MaximizedTabGroup

#Region "IsDraggingInternal"

        Friend ReadOnly Property IsDraggingInternal() As Boolean
            Get
                ' Reads the manager's own drag flag. IsDragging instead asks each group's tab
                ' manager.
                Return Me.isDraggingTab
            End Get
        End Property ' IsDraggingInternal

#End Region 'IsDraggingInternal

#Region "IsMdiClientSubclassed"

        Private ReadOnly Property IsMdiClientSubclassed() As Boolean
            Get
                ' False both when no subclasser object exists and when one exists but is not
                ' active. BorderColor relies on this before asking for a border refresh.
                If Me.mdiClientSubclasser Is Nothing Then
                    Return False
                Else
                    Return Me.mdiClientSubclasser.IsActive
                End If
            End Get
        End Property ' IsMdiClientSubclassed


#End Region 'IsMdiClientSubclassed

#Region "IsMdiParentSubclassed"

        Private ReadOnly Property IsMdiParentSubclassed() As Boolean
            Get
                ' Same rule as IsMdiClientSubclassed, applied to the parent form's subclasser.
                If Me.mdiParentSubclasser Is Nothing Then
                    Return False
                Else
                    Return Me.mdiParentSubclasser.IsActive
                End If
            End Get
        End Property ' IsMdiParentSubclassed

#End Region 'IsMdiParentSubclassed

#Region "IsActivatingMdiChild"

        Private ReadOnly Property IsActivatingMdiChild() As Boolean
            Get
                ' This and the following Is* properties are read-only views of flags set elsewhere
                ' in the class. None of them changes the flag.
                Return Me._isActivatingMdiChild
            End Get
        End Property

#End Region 'IsActivatingMdiChild

#Region "IsRestoringTabs"

        Private ReadOnly Property IsRestoringTabs() As Boolean
            Get
                Return Me._isRestoringTabs
            End Get
        End Property

#End Region 'IsRestoringTabs

#Region "IsRestoringTabGroup"

        Private ReadOnly Property IsRestoringTabGroup() As Boolean
            Get
                Return Me.restoringTabGroup
            End Get
        End Property

#End Region 'IsRestoringTabGroup

#Region "IsReleasingTabs"

        Private ReadOnly Property IsReleasingTabs() As Boolean
            Get
                Return Me._isReleasingTabs
            End Get
        End Property

#End Region 'IsReleasingTabs

#Region "HasMdiTabs"

        Private ReadOnly Property HasMdiTabs() As Boolean
            Get
                ' Checks root groups with HasTabsResolved, reading the _tabGroups field directly
                ' once HasTabGroups is True. If none has tabs, tabs that are only hidden still
                ' count, so this can be True with no group showing any tab.
                If Me.HasTabGroups Then
                    For Each tabGroup As MdiTabGroup In Me._tabGroups
                        If tabGroup.HasTabsResolved Then
                            Return True
                        End If
                    Next tabGroup
                End If

                Return Me.HasHiddenTabs
            End Get
        End Property ' HasMdiTabs

#End Region 'HasMdiTabs

#Region "AvailableMdiClientExtent"

        Private ReadOnly Property AvailableMdiClientExtent() As Integer
            Get
                ' This is the complement of CommonMdiClientExtent: the width for a Vertical layout
                ' and the height otherwise.
                If Me.Orientation = System.Windows.Forms.Orientation.Vertical Then
                    Return Me.MdiClientSize.Width
                Else
                    Return Me.MdiClientSize.Height
                End If
            End Get
        End Property ' AvailableMdiClientExtent

#End Region 'AvailableMdiClientExtent


#Region "TabGroupControls"

        Private ReadOnly Property TabGroupControls() As System.Collections.Specialized.HybridDictionary
            Get
                If Me._tabGroupControls Is Nothing Then
                    ' A HybridDictionary with a small starting capacity. It stores few entries as
                    ' a list and switches to a hashtable as it grows. TabFromPoint uses a tab
                    ' group as the key to find its MdiTabGroupControl.
                    Me._tabGroupControls = New System.Collections.Specialized.HybridDictionary(3)
                End If

                Return Me._tabGroupControls
            End Get
        End Property ' TabGroupControls


#End Region 'TabGroupControls

#Region "SplitterControls"

        Private ReadOnly Property SplitterControls() As System.Collections.Specialized.HybridDictionary
            Get
                If Me._splitterControls Is Nothing Then
                    ' Built the same way as TabGroupControls. It is created lazily, so reading
                    ' this property always returns a usable dictionary.
                    Me._splitterControls = New System.Collections.Specialized.HybridDictionary(3)
                End If

                Return Me._splitterControls
            End Get
        End Property ' SplitterControls

#End Region 'SplitterControls

#Region "IsLayoutSuspended"

        Private ReadOnly Property IsLayoutSuspended() As Boolean
            Get
                ' A counter and not a flag, so nested suspend requests stack up. Layout counts as
                ' suspended until the count drops back to zero.
                Return Me.suspendLayoutRequests > 0
            End Get
        End Property ' IsLayoutSuspended


#End Region 'IsLayoutSuspended

#Region "IsLayoutSuspendedResolved"

        Private ReadOnly Property IsLayoutSuspendedResolved() As Boolean
            Get
                ' Layout also counts as suspended while the component reports IsUpdating, even
                ' with no pending suspend requests.
                Return Me.IsLayoutSuspended OrElse Me.IsUpdating
            End Get
        End Property ' IsLayoutSuspendedResolved


#End Region 'IsLayoutSuspendedResolved

#Region "SplitterAppearanceCallback"

        Private ReadOnly Property SplitterAppearanceCallback() As Infragistics.Win.ResolveAppearanceCallback
            Get
                If Me._splitterAppearanceCallback Is Nothing Then
                    ' One cached delegate to ResolveSplitterAppearance, so every request for
                    ' splitter appearance resolution reuses the same callback instance.
                    Me._splitterAppearanceCallback = New ResolveAppearanceCallback(AddressOf ResolveSplitterAppearance)
                End If

                Return Me._splitterAppearanceCallback
            End Get
        End Property

#End Region 'SplitterAppearanceCallback

#Region "TabContextMenu"

        Private ReadOnly Property TabContextMenu() As Infragistics.Win.IGControls.IGContextMenu
            Get
                If Me._tabContextMenu Is Nothing Then
                    ' The ImageList is copied, and the Popup handler attached, only when the menu
                    ' is first created. An ImageList assigned later does not reach an existing
                    ' menu through this property.
                    Me._tabContextMenu = New Infragistics.Win.IGControls.IGContextMenu
                    Me._tabContextMenu.ImageList = Me.ImageList
                    AddHandler Me._tabContextMenu.Popup, AddressOf Me.OnContextMenuPopup
                End If
                ' The style is synced to the current ViewStyle on every read, so a view style
                ' change shows up the next time the menu is fetched. A style other than these
                ' three leaves the menu's previous Style unchanged.
                If Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Standard Then
                    Me._tabContextMenu.Style = Infragistics.Win.IGControls.MenuStyle.OfficeXP
                ElseIf Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Office2003 Then
                    Me._tabContextMenu.Style = Infragistics.Win.IGControls.MenuStyle.Office2003
                ElseIf Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.VisualStudio2005 Then
                    Me._tabContextMenu.Style = Infragistics.Win.IGControls.MenuStyle.VisualStudio2005
                End If
                Return Me._tabContextMenu
            End Get
        End Property

#End Region 'TabContextMenu

#Region "MenuItemClickHandler"

        Private ReadOnly Property MenuItemClickHandler() As EventHandler
            Get
                If Me._menuItemClickHandler Is Nothing Then
                    ' Cached so that attaching and detaching menu item Click handlers uses one
                    ' delegate instance aimed at OnMenuItemClick.
                    Me._menuItemClickHandler = New EventHandler(AddressOf OnMenuItemClick)
                End If

                Return Me._menuItemClickHandler
            End Get
        End Property

#End Region 'MenuItemClickHandler

#Region "MenuItemDisposedHandler"

        Private ReadOnly Property MenuItemDisposedHandler() As EventHandler
            Get
                If Me._menuItemDisposedHandler Is Nothing Then
                    ' Cached for the same reason as MenuItemClickHandler, pointing at
                    ' OnMenuItemDisposed.
                    Me._menuItemDisposedHandler = New EventHandler(AddressOf Me.OnMenuItemDisposed)
                End If

                Return Me._menuItemDisposedHandler
            End Get
        End Property

#End Region 'MenuItemDisposedHandler

#Region "NewHorizontalGroupImage"

        Private ReadOnly Property NewHorizontalGroupImage() As Bitmap
            Get
                ' Loaded from the assembly's manifest resources on first use. The stream is kept
                ' in a field because an Image created with FromStream needs its stream to stay
                ' open for the image's whole lifetime. If the loaded image is not a Bitmap,
                ' TryCast leaves the field Nothing and the next read loads it again.
                If Me.newTabGroupHorzImage Is Nothing Then
                    Dim thisAsmType As Type = GetType(UltraTabbedMdiManager)
                    Me.newTabGroupHorzImgStream = thisAsmType.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "TabGroupHorizontal.bmp")
                    newTabGroupHorzImage = TryCast(Image.FromStream(Me.newTabGroupHorzImgStream), Bitmap)
                End If
                Return Me.newTabGroupHorzImage
            End Get
        End Property ' NewHorizontalGroupImage


#End Region 'NewHorizontalGroupImage

#Region "NewVerticalGroupImage"

        Private ReadOnly Property NewVerticalGroupImage() As Bitmap
            Get
                If Me.newTabGroupVertImage Is Nothing Then
                    Dim thisAsmType As Type = GetType(UltraTabbedMdiManager)
                    ' Same lazy loading as the horizontal image, with its own field for the stream
                    ' that must stay open.
                    Me.newTabGroupVertImgStream = thisAsmType.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "TabGroupVertical.bmp")
                    newTabGroupVertImage = TryCast(Image.FromStream(Me.newTabGroupVertImgStream), Bitmap)
                End If
                Return Me.newTabGroupVertImage
            End Get
        End Property ' NewVerticalGroupImage


#End Region 'NewVerticalGroupImage

#Region "NewVerticalGroupImageVS2005"

        Private ReadOnly Property NewVerticalGroupImageVS2005() As Bitmap
            Get
                If Me.newTabGroupVertImageVS2005 Is Nothing Then
                    Dim thisAsmType As Type = GetType(UltraTabbedMdiManager)
                    ' A separate resource and stream field from the plain vertical image, so both
                    ' bitmaps can be held at the same time.
                    Me.newTabGroupVertImgStreamVS2005 = thisAsmType.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "TabGroupVerticalVS2005.bmp")
                    newTabGroupVertImageVS2005 = TryCast(Image.FromStream(Me.newTabGroupVertImgStreamVS2005), Bitmap)
                End If
                Return Me.newTabGroupVertImageVS2005
            End Get
        End Property ' NewVerticalGroupImageVS2005


#End Region 'NewVerticalGroupImageVS2005

#Region "PositioningControls"

        Private ReadOnly Property PositioningControls() As Boolean
            Get
                Return Me._positioningControls
            End Get
        End Property ' PositioningControls

#End Region 'PositioningControls

#Region "DragDropHelper"

        Private ReadOnly Property DragDropHelper() As DragDropHelper
            Get
                If Me.dragHelper Is Nothing Then
                    ' Created once, with this manager as owner, and then reused for every drag.
                    Me.dragHelper = New DragDropHelper(Me)
                End If

                Return Me.dragHelper
            End Get
        End Property

#End Region 'DragDropHelper

#Region "Private Properties for delayed tabGroup redraw and hiding"

        Private ReadOnly Property WaitingForDelayedRedraw() As Boolean
            Get
                ' True while an Idle hook is waiting, or while a delayed redraw has been started
                ' and has not yet reported completion. No redraw object at all counts as not
                ' waiting.
                Return Me.hookedIdle OrElse _
                        (Me._delayedRedraw IsNot Nothing AndAlso Me._delayedRedraw.IsCompleted = False)
            End Get
        End Property

#End Region ' Private Properties for delayed tabGroup redraw and hiding

#Region "SuppressSplitterLeadingEdge"

        Private ReadOnly Property SuppressSplitterLeadingEdge() As Boolean
            Get

                ' True only when all four hold: nesting is not allowed, no root group has
                ' children, the view style is VisualStudio2005, and the splitter has no border.
                ' Changing any one of them, for example setting a splitter border style, gives
                ' False.
                If Not Me.AllowNestedTabGroupsResolved AndAlso _
                    Not Me.HasNestedTabGroups AndAlso _
                    (Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.VisualStudio2005 AndAlso Me.SplitterBorderStyle = UIElementBorderStyle.None) Then
                    Return True
                End If


                Return False

            End Get
        End Property

#End Region 'SuppressSplitterLeadingEdge

#Region "TabGroupsWithTabsCount"

        Private ReadOnly Property TabGroupsWithTabsCount() As Integer

            Get

                ' Counts nested groups too, so a child group holding tabs counts toward the limit
                ' while its empty parent does not. For example, a root group split into two
                ' children that both hold tabs gives 2.
                Dim groupsWithTabsCount As Integer = 0

                If Me.HasTabGroups Then

                    For Each group As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)
                        If group.HasTabs Then
                            groupsWithTabsCount += 1
                        End If
                    Next group

                End If

                Return groupsWithTabsCount

            End Get

        End Property

#End Region 'TabGroupsWithTabsCount

#End Region 'Private Properties

#Region "Methods"

#Region "MoveToNewGroup"

        Public Function MoveToNewGroup(ByVal tab As MdiTab) As MdiTabGroup
            ' Defaults to placing the new group at the Last position.
            Return Me.MoveToNewGroup(tab, MdiTabGroupPosition.Last)
        End Function

        Public Function MoveToNewGroup(ByVal tab As MdiTab, ByVal relativeGroup As MdiTabGroupPosition) As MdiTabGroup

            ' Uses the manager's Orientation unless the tab's group is nested inside another
            ' group, in which case that group's own orientation is used, so the new group splits
            ' in the same direction as its siblings.
            Dim groupOrientation As System.Windows.Forms.Orientation = Me.Orientation

            If Not tab.TabGroup Is Nothing AndAlso _
                Not tab.TabGroup.Parent Is Nothing Then
                groupOrientation = tab.TabGroup.TabGroupOrientation
            End If

            Return Me.MoveToNewGroup(tab, relativeGroup, groupOrientation)

        End Function

        Public Function MoveToNewGroup(ByVal tab As MdiTab, ByVal relativeGroup As MdiTabGroupPosition, ByVal orientation As System.Windows.Forms.Orientation) As MdiTabGroup

            ' Checked before tab.TabGroup is read, so a Nothing tab gives ArgumentNullException
            ' and not a null reference error.
            If tab Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_28"), SR.GetString(Nothing, "LE_V2_Exception_29"))
            End If

            Dim groupForOperation As MdiTabGroup
            If tab.TabGroup Is Nothing Then
                groupForOperation = Nothing
            Else
                ' A tab with no group has no position to resolve, so First and Last then pass
                ' Nothing as the group to split relative to.
                groupForOperation = Me.TabGroupFromPosition(tab.TabGroup, relativeGroup)
            End If

            Dim operationRelativePosition As RelativePosition

            ' First splits before the group found for that position, and Last and any other value
            ' split after it. Previous and Next replace the lookup with the tab's own group, so
            ' the new group sits directly before or after the group the tab is leaving. For a tab
            ' with no group, all four paths pass Nothing.
            Select Case relativeGroup

                Case MdiTabGroupPosition.First
                    operationRelativePosition = RelativePosition.Before

                Case MdiTabGroupPosition.Previous
                    groupForOperation = tab.TabGroup
                    operationRelativePosition = RelativePosition.Before

                Case MdiTabGroupPosition.Next
                    groupForOperation = tab.TabGroup
                    operationRelativePosition = RelativePosition.After

                Case Else
                    operationRelativePosition = RelativePosition.After

            End Select

            Return Me.MoveToNewGroup(tab, groupForOperation, operationRelativePosition, orientation)


        End Function


        Public Overridable Function MoveToNewGroup(ByVal tab As MdiTab, ByVal relativeGroup As MdiTabGroup, _
             ByVal relativePosition As RelativePosition) As MdiTabGroup

            ' Same rule as the position-based overload, but the orientation comes from the
            ' relative group when that group is nested. A root group or Nothing falls back to the
            ' manager's Orientation.
            Dim groupOrientation As System.Windows.Forms.Orientation = Me.Orientation

            If Not relativeGroup Is Nothing AndAlso _
                Not relativeGroup.Parent Is Nothing Then
                groupOrientation = relativeGroup.TabGroupOrientation
            End If


            Return Me.MoveToNewGroup(tab, relativeGroup, relativePosition, groupOrientation)

        End Function

        Public Overridable Function MoveToNewGroup(ByVal tab As MdiTab, ByVal relativeGroup As MdiTabGroup, _
            ByVal relativePosition As RelativePosition, ByVal orientation As System.Windows.Forms.Orientation) As MdiTabGroup

            If tab Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_28"), SR.GetString(Nothing, "LE_V2_Exception_29"))
            End If

            ' The guards run in a fixed order: a Nothing tab, a hidden form, then any
            ' InitializeTab, InitializeTabGroup or RestoreTab event still in progress. A move
            ' cannot start from inside those event handlers, and the first failing guard decides
            ' which exception is thrown.
            If tab.IsFormVisible = False Then
                Throw New System.InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_35"))
            End If

            If (Me.EventManager.InProgress(TabbedMdiEventIds.InitializeTab)) Then
                Throw New System.InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_36"))
            End If

            If (Me.EventManager.InProgress(TabbedMdiEventIds.InitializeTabGroup)) Then
                Throw New System.InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_37"))
            End If

            If (Me.EventManager.InProgress(TabbedMdiEventIds.RestoreTab)) Then
                Throw New System.InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_64"))
            End If

            ' With no tab groups yet, the tab simply gets a group of its own.
            If (Me.TabGroups.Count = 0) Then
                ' Only the first group can change the manager's root orientation. Once groups
                ' exist, the requested orientation is passed to SplitTabGroup and the manager's
                ' Orientation is left as it is.
                If (Me.Orientation <> orientation) Then
                    Me.Orientation = orientation
                End If

                Me.AddTabToTabGroup(tab)
            Else
                Me.SplitTabGroup(tab, relativeGroup, relativePosition, orientation)
            End If


            ' Read after the move, so the caller gets the group the tab now belongs to: the first
            ' group, or the new one created by the split.
            Return tab.TabGroup

        End Function ' MoveToNewGroup

#End Region 'MoveToNewGroup

#Region "MoveToGroup"

        Public Function MoveToGroup(ByVal tab As MdiTab, ByVal tabGroup As MdiTabGroup) As Boolean

            If tab Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_28"), SR.GetString(Nothing, "LE_V2_Exception_29"))
            End If

            If tabGroup Is Nothing Then
                Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_13"), SR.GetString(Nothing, "LE_V2_Exception_24"))
            End If

            ' Moving a tab to the group it is already in returns False and changes nothing, so
            ' callers can tell that no move took place.
            If tabGroup Is tab.TabGroup Then
                Return False
            End If

            ' Passing Tabs.Count as the index appends the tab after the group's existing tabs.
            Return Me.MoveToGroup(tab, tabGroup, tabGroup.Tabs.Count)

        End Function ' MoveToGroup

        Public Overridable Function MoveToGroup(ByVal tab As MdiTab, ByVal tabGroup As MdiTabGroup, ByVal tabIndex As Integer) As Boolean

            If tab Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_28"), SR.GetString(Nothing, "LE_V2_Exception_29"))
            End If

            If tabGroup Is Nothing Then
                Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_13"), SR.GetString(Nothing, "LE_V2_Exception_24"))
            End If

            If tab.IsFormVisible = False Then
                Throw New System.InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_35"))
            End If

            If (Me.EventManager.InProgress(TabbedMdiEventIds.InitializeTab)) Then
                Throw New System.InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_36"))
            End If

            If (Me.EventManager.InProgress(TabbedMdiEventIds.InitializeTabGroup)) Then
                Throw New System.InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_37"))
            End If

            If Me.EventManager.InProgress(TabbedMdiEventIds.RestoreTab) Then
                Throw New System.InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_64"))
            End If

            ' Tabs belong only to groups with no child groups, so a group that contains other
            ' groups is rejected as a target.
            If tabGroup.HasTabGroups Then
                Throw New System.InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_66"))
            End If

            ' There is no same-group shortcut in this overload, so a request naming the tab's
            ' current group still reaches MoveTab, which gets the caller's index unchanged.
            Return MoveTab(tab, tabGroup, tabIndex, False, True)

        End Function

        Public Function MoveToGroup(ByVal tab As MdiTab, ByVal position As MdiTabGroupPosition) As Boolean

            If tab Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_28"), SR.GetString(Nothing, "LE_V2_Exception_29"))
            End If

            ' The position is taken relative to the tab's current group. If the lookup gives
            ' Nothing, the overload called next throws ArgumentNullException for the group.
            Dim tabGroup As MdiTabGroup = Me.TabGroupFromPosition(tab.TabGroup, position)

            Return Me.MoveToGroup(tab, tabGroup)
        End Function

        Public Function MoveToGroup(ByVal tab As MdiTab, ByVal position As MdiTabGroupPosition, _
                                    ByVal tabIndex As Integer) As Boolean

            If tab Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_28"), SR.GetString(Nothing, "LE_V2_Exception_29"))
            End If

            ' Resolved the same way, but the call that follows goes straight to the index-taking
            ' overload, so the same-group shortcut of the two-argument MoveToGroup does not apply.
            Dim tabGroup As MdiTabGroup = Me.TabGroupFromPosition(tab.TabGroup, position)

            Return Me.MoveToGroup(tab, tabGroup, tabIndex)
        End Function

#End Region 'MoveToGroup

#Region "Load/Save methods"

        ''' <summary>
        ''' Loads tab group related information from the stream.
        ''' </summary>
        ''' <param name="stream">The stream to read from.</param>
        Public Sub LoadFromBinary(ByVal stream As System.IO.Stream)
            ' False selects the binary format, and the LoadFromXml overloads pass True to the same
            ' Load method.
            Me.Load(stream, False)
        End Sub

        ''' <summary>
        ''' Loads tab group related information from the specified file.
        ''' </summary>
        ''' <param name="filename">The file to read from.</param>
        Public Sub LoadFromBinary(ByVal filename As String)
            ' FileMode.Open throws for a missing file before Load runs. The Finally block closes
            ' the file even when Load throws.
            Dim fileStream As New System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Try
                Me.Load(fileStream, False)
            Finally
                fileStream.Close()
            End Try
        End Sub


        ''' <summary>
        ''' Loads tab group related information from the stream.
        ''' </summary>
        ''' <param name="stream">The stream to read from.</param>
        Public Sub LoadFromXml(ByVal stream As System.IO.Stream)
            ' Same worker as LoadFromBinary, with True selecting the XML format.
            Me.Load(stream, True)
        End Sub

        ''' <summary>
        ''' Loads tab group related information from the specified file.
        ''' </summary>
        ''' <param name="filename">The file to read from.</param>
        Public Sub LoadFromXml(ByVal filename As String)
            Dim fileStream As New System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Try
                Me.Load(fileStream, True)
            Finally
                fileStream.Close()
            End Try
        End Sub


        ''' <summary>
        ''' Saves the tab group information to the specified stream.
        ''' </summary>
        ''' <param name="stream">The stream.</param>
        Public Sub SaveAsBinary(ByVal stream As System.IO.Stream)
            ' False selects the binary format, and the SaveAsXml overloads pass True to the same
            ' Save method.
            Me.Save(stream, False)
        End Sub

        ''' <summary>
        ''' Saves the tab group information to the specified file.
        ''' </summary>
        ''' <param name="filename">The file.</param>
        Public Sub SaveAsBinary(ByVal filename As String)
            ' FileMode.Create replaces any existing file with an empty one before Save writes, and
            ' the Finally block closes the handle even when Save throws.
            Dim fileStream As New System.IO.FileStream(filename, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Try
                Me.Save(fileStream, False)
            Finally
                fileStream.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Saves the tab group information to the specified stream.
        ''' </summary>
        ''' <param name="stream">The stream.</param>
        Public Sub SaveAsXml(ByVal stream As System.IO.Stream)
            Me.Save(stream, True)
        End Sub

        ''' <summary>
        ''' Saves the tab group information to the specified file.
        ''' </summary>
        ''' <param name="filename">The file.</param>
        Public Sub SaveAsXml(ByVal filename As String)
            ' Same file handling as SaveAsBinary, with True passed to select the XML format.
            Dim fileStream As New System.IO.FileStream(filename, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Try
                Me.Save(fileStream, True)
            Finally
                fileStream.Close()
            End Try
        End Sub

#End Region 'Load/Save methods

#Region "Tab Helpers"

#Region "TabGroupFromPoint"

        Public Function TabGroupFromPoint(ByVal point As Point) As MdiTabGroup
            ' The point is in screen coordinates. A client that is missing, disposing or disposed
            ' makes the conversion below meaningless, so Nothing is returned first.
            If Me.mdiClient Is Nothing OrElse Me.mdiClient.IsDisposed _
                OrElse Me.mdiClient.Disposing Then
                Return Nothing
            End If

            ' Convert the screen point to a position relative to the mdiClient.
            '
            Dim clientPoint As Point = Me.mdiClient.PointToClient(point)

            ' Don't bother doing anything if the point is outside the MdiClient's
            ' client area.
            '
            If Not Me.mdiClient.ClientRectangle.Contains(clientPoint) Then
                Return Nothing
            End If

            ' The parent is checked only after the point is known to fall inside the client area,
            ' because the group areas are compared in parent-form coordinates.
            If Me.MdiParent Is Nothing OrElse Me.MdiParent.IsDisposed OrElse Me.MdiParent.Disposing Then
                Return Nothing
            End If

            ' Get a position relative to the mdi parent form.
            Dim formPoint As Point = Me.MdiParent.PointToClient(point)

            ' Starts at the root groups and descends through the tree.
            Return Me.TabGroupFromPointHelper(Me.TabGroups, formPoint)
        End Function

        Private Function TabGroupFromPointHelper(ByVal groups As MdiTabGroupsCollection, ByVal formPoint As Point) As MdiTabGroup

            Dim groupArea As Rectangle
            ' The first group in collection order whose area contains the point wins. In a group
            ' with children, the search goes one level deeper. If no child contains the point, for
            ' example when it lands between children, the parent group itself is returned, so the
            ' result can be a group that holds other groups.
            For Each tabGroup As MdiTabGroup In groups
                groupArea = Me.TabGroupManager.GetTabGroupArea(tabGroup)
                If groupArea.Contains(formPoint) Then
                    If tabGroup.HasTabGroups Then
                        Dim groupFromPoint As MdiTabGroup = Me.TabGroupFromPointHelper(tabGroup.TabGroups, formPoint)
                        Return If(groupFromPoint IsNot Nothing, groupFromPoint, tabGroup)
                    Else
                        Return tabGroup
                    End If
                End If
            Next tabGroup
            Return Nothing
        End Function ' TabGroupFromPointHelper


#End Region 'TabGroupFromPoint

#Region "TabFromPoint"
        ' Return the tab based on the screen point.
        '
        Public Function TabFromPoint(ByVal point As Point) As MdiTab
            Dim tabGroup As MdiTabGroup = Me.TabGroupFromPoint(point)

            If tabGroup Is Nothing Then
                Return Nothing
            End If

            ' The control is found through the TabGroupControls dictionary, with the group as the
            ' key. A group without a live control yields Nothing.
            Dim tabGroupControl As MdiTabGroupControl = TryCast(Me.TabGroupControls(tabGroup), MdiTabGroupControl)

            If tabGroupControl Is Nothing OrElse _
                tabGroupControl.IsDisposed OrElse _
                tabGroupControl.Disposing Then
                Return Nothing
            End If

            ' The hit test runs in the group control's own coordinates, so the screen point is
            ' converted once more.
            Dim pointControl As Point = tabGroupControl.PointToClient(point)
            Dim mainElement As UIElement = DirectCast(tabGroupControl, IUltraControlElement).MainUIElement

            If mainElement Is Nothing Then
                Return Nothing
            End If

            Dim elementFromPoint As UIElement = mainElement.ElementFromPoint(pointControl)

            If elementFromPoint IsNot Nothing Then
                ' Asks the hit element for its MdiTab context. If the element has none, TryCast
                ' gives Nothing and no tab is returned.
                Return TryCast(elementFromPoint.GetContext(GetType(MdiTab), True), MdiTab)
            End If

            Return Nothing
        End Function ' TabFromPoint


#End Region 'TabFromPoint

#Region "TabFromForm"

        Public Function TabFromForm(ByVal form As System.Windows.Forms.Form) As MdiTab
            ' Passes True for all three of GetTabFromForm's flags.
            Return GetTabFromForm(form, True, True, True)
        End Function 'TabFromForm

#End Region 'TabFromForm

#Region "TabFromKey"

        Public Function TabFromKey(ByVal key As String) As MdiTab
            ' Tabs shown in groups are searched before hidden tabs, and the first match is
            ' returned. String.Equals is an ordinal, case-sensitive comparison, and a key of
            ' Nothing matches a tab whose Key is also Nothing.
            For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)
                For Each tab As MdiTab In tabGroup.Tabs
                    If String.Equals(tab.Key, key) Then
                        Return tab
                    End If
                Next tab
            Next tabGroup

            For Each tab As MdiTab In Me.HiddenTabs
                If String.Equals(tab.Key, key) Then
                    Return tab
                End If
            Next tab

            Return Nothing
        End Function

#End Region 'TabFromKey

#Region "TabsFromKey"

        Public Function TabsFromKey(ByVal key As String) As MdiTab()
            ' The list is created only when the first match is found, so searching for a key no
            ' tab has allocates nothing.
            Dim arr As ArrayList = Nothing
            For Each tabGroup As MdiTabGroup In Me.TabGroups.GetNestedTabGroups(True)
                For Each tab As MdiTab In tabGroup.Tabs
                    If String.Equals(tab.Key, key) Then
                        If arr Is Nothing Then
                            arr = New ArrayList()
                        End If
                        arr.Add(tab)
                    End If
                Next tab
            Next tabGroup

            For Each tab As MdiTab In Me.HiddenTabs
                If String.Equals(tab.Key, key) Then
                    If arr Is Nothing Then
                        arr = New ArrayList()
                    End If
                    arr.Add(tab)
                End If
            Next tab

            ' No match returns Nothing and not an empty array, so callers must test for Nothing
            ' before reading Length.
            If arr Is Nothing Then
                Return Nothing
            End If

            arr.TrimToSize()
            ' Matches come back in search order, with tabs in groups before hidden tabs. Passing
            ' the element type gives a real MdiTab array that DirectCast can convert.
            Return DirectCast(arr.ToArray(GetType(MdiTab)), MdiTab())
        End Function ' TabsFromKey

#End Region 'TabsFromKey

#End Region 'Tab Helpers

        ''' <summary>
        ''' Resets the tabgroups by removing the tabgroups and hiding all the tabs.
        ''' </summary>
        Public Sub Reset()
            ' The work happens in ResetComponent, which is called with False.
            Me.ResetComponent(False)
        End Sub

#End Region 'Methods

    End Class


End Namespace
